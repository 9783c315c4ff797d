// Stand-in for the control suite's shared library (Infragistics.Shared): licensing. The
// licence provider never grants a licence: it looks for the product's licence file, finds
// none, and reports it missing (FileNotFoundException), which the controls' constructors
// swallow.
using System;
using System.ComponentModel;
using System.IO;

namespace Infragistics.Shared
{
	public partial class UltraLicense : License
	{
		private readonly string key;

		protected UltraLicense(string key) { this.key = key; }

		public override string LicenseKey { get { return this.key; } }

		public override void Dispose() { }
	}

	public partial interface IUltraLicensedComponent
	{
		UltraLicense License { get; }
	}

	[AttributeUsage(AttributeTargets.Class)]
	public partial class UltraLicenseAttribute : Attribute
	{
		private readonly string productName;

		public UltraLicenseAttribute(string productName) { this.productName = productName; }

		public string ProductName { get { return this.productName; } }
	}

	public partial class UltraLicenseProvider : LicenseProvider
	{
		public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions)
		{
			string product = type.Name;
			object[] attrs = type.GetCustomAttributes(typeof(UltraLicenseAttribute), true);
			if (attrs.Length > 0)
				product = ((UltraLicenseAttribute)attrs[0]).ProductName;

			// No licence file is shipped with this program: report it missing.
			string fileName = product + ".lic";
			throw new FileNotFoundException("No licence file was found for " + product + ".", fileName);
		}
	}
}
