using System;


	/// <summary>
	/// Attribute to signal that a sub-datatable exists
	/// </summary>
	[AttributeUsage((System.AttributeTargets.Property),Inherited=true)]
	public class PropertyNameAttribute : System.Attribute
	{
		/// <summary>
		/// Set once by the constructor and read-only after that.
		/// </summary>
		private string name;

		/// <summary>
		/// Creates a new attribute
		/// </summary>
		public PropertyNameAttribute(string name)
		{
			// Stored as given, and a null name is not rejected.
			this.name = name;
		}

		/// <summary>
		/// Name of sub-datatable
		/// </summary>
		public string Name
		{
			get
			{
				return this.name;
			}
		}
	}
