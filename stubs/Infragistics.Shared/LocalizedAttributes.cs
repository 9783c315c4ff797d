// Stand-in for the control suite's shared library (Infragistics.Shared): the localized
// description/category attributes that the grid puts on its properties (the key is shown as it
// is: the texts behind the keys are the product's own and not here) and the string resource
// lookup SR, which reads the asking assembly's own SR resources.
using System;
using System.ComponentModel;

namespace Infragistics.Shared
{
	[AttributeUsage(AttributeTargets.All)]
	public partial class LocalizedDescriptionAttribute : DescriptionAttribute
	{
		public LocalizedDescriptionAttribute(string key) : base(key) { }
	}

	[AttributeUsage(AttributeTargets.All)]
	public partial class LocalizedCategoryAttribute : CategoryAttribute
	{
		public LocalizedCategoryAttribute(string key) : base(key) { }
	}

	[AttributeUsage(AttributeTargets.Class | AttributeTargets.Property, AllowMultiple = true)]
	public partial class LocalizedUltraPropertyPageAttribute : Attribute
	{
		private readonly string captionKey;
		private readonly string[] properties;

		public LocalizedUltraPropertyPageAttribute(string captionKey, params string[] properties)
		{
			this.captionKey = captionKey;
			this.properties = properties;
		}

		public string Caption { get { return this.captionKey; } }
		public string[] Properties { get { return this.properties; } }
	}

	/// <summary>The shared library's string resource. It keeps no texts of its own: a key is looked
	/// up in the string resource (the "SR" resources) of the assembly that asks, and comes back as
	/// it is when that has none; the arguments fill the text's {0}, {1}... placeholders.</summary>
	public static partial class SR
	{
		private static readonly System.Collections.Hashtable managers = new System.Collections.Hashtable();

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static string GetString(string name)
		{
			return Lookup(System.Reflection.Assembly.GetCallingAssembly(), name, null);
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public static string GetString(string name, params object[] args)
		{
			return Lookup(System.Reflection.Assembly.GetCallingAssembly(), name, args);
		}

		private static string Lookup(System.Reflection.Assembly assembly, string name, object[] args)
		{
			string text = null;
			System.Resources.ResourceManager manager = GetManager(assembly);
			if (manager != null && name != null)
			{
				try
				{
					text = manager.GetString(name, System.Globalization.CultureInfo.CurrentUICulture);
				}
				catch (System.Resources.MissingManifestResourceException)
				{
				}
			}
			if (text == null)
				return name;
			if (args == null || args.Length == 0)
				return text;
			return string.Format(System.Globalization.CultureInfo.CurrentCulture, text, args);
		}

		private static System.Resources.ResourceManager GetManager(System.Reflection.Assembly assembly)
		{
			lock (managers)
			{
				if (managers.ContainsKey(assembly))
					return (System.Resources.ResourceManager)managers[assembly];
				System.Resources.ResourceManager manager = null;
				foreach (string resource in assembly.GetManifestResourceNames())
				{
					if (resource == "SR.resources" || resource.EndsWith(".SR.resources", StringComparison.Ordinal))
					{
						manager = new System.Resources.ResourceManager(resource.Substring(0, resource.Length - ".resources".Length), assembly);
						break;
					}
				}
				managers[assembly] = manager;
				return manager;
			}
		}
	}
}
