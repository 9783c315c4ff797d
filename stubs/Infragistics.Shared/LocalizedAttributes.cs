// Stand-in for the control suite's shared library (Infragistics.Shared): the localized
// description/category attributes that the grid puts on its properties. The text behind a
// key lives in the product's own resources, which this stand-in does not have: the key is
// shown as it is.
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

	/// <summary>The shared library's string resource. It holds no texts here: a key comes back as it
	/// is, followed by its arguments.</summary>
	public static partial class SR
	{
		public static string GetString(string name)
		{
			return name;
		}

		public static string GetString(string name, params object[] args)
		{
			if (args == null || args.Length == 0)
				return name;
			return name + " " + string.Join(", ", Array.ConvertAll(args, a => Convert.ToString(a)));
		}
	}
}
