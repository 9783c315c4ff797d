using System.Collections;


	/// <summary>
	/// Base data table. All sub-classes should inherit from this class.
	/// </summary>
	public class ValueStore : Schema
	{
#region Protected Members

		/// <summary>
		/// The underlying collection used for storage.
		/// </summary>
		protected Hashtable values;

#endregion

#region Constructors

		/// <summary>
		/// Creates a new instance of a data table.
		/// </summary>
		public ValueStore()
		{
			// Keys are property names. A Hashtable returns null for a missing key instead of
			// throwing, so unset values read as null.
			this.values = new Hashtable();
		}

#endregion

#region Public Indexers

		/// <summary>
		/// Gets or sets the value of a certain key.
		/// </summary>
		public object this[string key] 
		{
			get
			{
				return values[key];
			}
			set
			{
				values[key] = value;
			}
		}
#endregion

        #region Getting & Setting Values (Methods)
        /// <summary>
        /// This is an event-handler that gets called whenever a value is retrieved from the DataTable.
        /// </summary>
        /// <remarks>
        /// Call this base-member from within your GetValue implementation to ensure that 
        /// the event is fired.
        /// </remarks>
        protected override void OnGetValue( ValueAccess access )
        {
            // The stored value is written into the access before the base handler runs, so
            // listeners see the current value.
            access.Value = this.values[access.Mapping.Name];
            base.OnGetValue( access );
        }

        /// <summary>
        /// This is an event-handler that gets called whenever a value is set.
        /// </summary>
        /// <remarks>
        /// <para>Please call this base-member anywhere within your 
        /// SetValue implementation to ensure that the event is fired.</para>
        /// </remarks>
        protected override void OnSetValue( ValueAccess access )
        {
            base.OnSetValue( access );
            // Stored after the base handler runs, so the base can still act on the value being
            // set.
            this.values[access.Mapping.Name] = access.Value;
        }
        #endregion

    }
