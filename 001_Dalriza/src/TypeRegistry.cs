using System;
using System.Reflection;
using System.Collections;

/// <summary>
/// Registers model element types by key and creates instances of them.
/// </summary>
public class TypeRegistry
{
	/// <summary>
	/// Indicates the signature of a function resolving a local id to a key.
	/// </summary>
	public delegate string KeyResolver(int localId);

	/// <summary>
	/// Constructs a registry.
	/// </summary>
	public TypeRegistry()
	{
	}


	/// <summary>
	/// Keys to registered types.
	/// </summary>
	private static System.Collections.Hashtable typesByKey = new System.Collections.Hashtable();

	/// <summary>
	/// A record of the assemblies whose types are already registered.
	/// </summary>
	private static System.Collections.Hashtable registeredAssemblies = new System.Collections.Hashtable();

	/// <summary>
	/// Indicates whether a given assembly has had its types already registered.
	/// </summary>
	public static bool IsAssemblyRegistered(System.Reflection.Assembly iAssembly)
	{
		return registeredAssemblies.Contains(iAssembly.FullName);
	}

	/// <summary>
	/// Scans a given assembly for attributed model element types and records
	/// them in the local collection.
	/// </summary>
	/// <param name="iAssembly"></param>
	/// <param name="pfnSharedDatatype"></param>
	public static void RegisterAssemblyTypes(System.Reflection.Assembly iAssembly, TypeRegistry.KeyResolver pfnSharedDatatype)
	{
		if(!registeredAssemblies.Contains(iAssembly.FullName))
		{
			registeredAssemblies[iAssembly.FullName] = true;
			//Iterate over each type in the assembly
			System.Type layoutType = typeof(IModelElement);

			foreach (System.Type oType in iAssembly.GetTypes())
			{
				//Make sure that its a layout...
				if ( layoutType.IsAssignableFrom(oType) && oType.IsClass && !oType.IsAbstract)
				{
					object[] oAttributes = oType.GetCustomAttributes(typeof(RegisteredNameAttribute), false);

					//Make sure it has the attribute...
					if (oAttributes.Length>0)
					{
						RegisteredNameAttribute bdatatype = (RegisteredNameAttribute) oAttributes[0];

						if (bdatatype.IsLiteral)
						{//The key is directly assigned...
							typesByKey[bdatatype.Name] = oType;
						}
						else
						{//The key must be resolved given a callback function pointer.
							if (null != pfnSharedDatatype)
							{
								string guid = pfnSharedDatatype(bdatatype.LocalId);
								typesByKey[guid] = oType;
							}
						}
					}
				}
			}
		}	
	}

	/// <summary>
	/// Scans a given assembly for attributed model element types.
	/// </summary>
	/// <param name="iAssembly"></param>
	/// <param name="pfnSharedDatatype"></param>
	public static void ValidateAssemblyTypes(System.Reflection.Assembly iAssembly, TypeRegistry.KeyResolver pfnSharedDatatype)
	{
		System.Type layoutType = typeof(IModelElement);

		foreach (System.Type oType in iAssembly.GetTypes())
		{
			//Make sure that this is a layout...
			if ( layoutType.IsAssignableFrom(oType) && oType.IsClass && !oType.IsAbstract)
			{
				object[] oAttributes = oType.GetCustomAttributes(typeof(RegisteredNameAttribute), false);
			}
		}
	}

	/// <summary>
	/// Removes an assembly from the set of registered assemblies.
	/// </summary>
	/// <param name="iAssembly"></param>
	public static void UnregisterAssembly(System.Reflection.Assembly iAssembly)
	{
		registeredAssemblies.Remove(iAssembly.FullName);
	}

	/// <summary>
	/// Creates an instance of the type registered under the given key.
	/// </summary>
	/// <param name="guid"></param>
	/// <returns></returns>
	public virtual IModelElement CreateInstance(string guid)
	{
		System.Type type = typesByKey[guid] as System.Type;

		if(null!=type)
			return Activator.CreateInstance(type, true) as IModelElement;

		throw new ArgumentException(guid + StringTable.GetString("ؗؗ ؍"), StringTable.GetString("ݳ٭۰ؚأمئټ%۸أ؟۝"));
	}

	/// <summary>
	/// Add the specified global type to the collection.
	/// </summary>
	/// <param name="guid"></param>
	/// <param name="iType"></param>
	public static void RegisterType(string guid, Type iType)
	{
		typesByKey[guid] = iType;
	}
}
