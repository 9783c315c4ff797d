using System;
using System.Collections;
using System.Reflection;

/// <summary>
/// Creates the object that a stored structure id names: the loaded type whose PersistentType attribute carries that id.
/// </summary>
public class DefaultBinder : IObjectBinder
{
	private static Hashtable typesById = new Hashtable();
	private static Hashtable scannedAssemblies = new Hashtable();

	public virtual object CreateObject(StructureDescriptorId storeStructureId)
	{
		Type type = FindType(storeStructureId);
		return type == null ? null : Activator.CreateInstance(type, true);
	}

	/// <summary>
	/// Finds the type registered under the id, scanning the assemblies not yet scanned.
	/// </summary>
	protected static Type FindType(StructureDescriptorId id)
	{
		lock (typesById)
		{
			Type type = typesById[id] as Type;
			if (type != null)
				return type;
			foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				if (scannedAssemblies.ContainsKey(assembly.FullName) || assembly is System.Reflection.Emit.AssemblyBuilder)
					continue;
				scannedAssemblies[assembly.FullName] = true;
				Type[] types;
				try
				{
					types = assembly.GetTypes();
				}
				catch (ReflectionTypeLoadException e)
				{
					types = e.Types;
				}
				foreach (Type t in types)
				{
					if (t == null)
						continue;
					foreach (PersistentTypeAttribute attr in t.GetCustomAttributes(typeof(PersistentTypeAttribute), false))
						typesById[attr.DescriptorId] = t;
				}
			}
			return typesById[id] as Type;
		}
	}
}
