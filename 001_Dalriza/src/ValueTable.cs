using System.Collections;
using System.Runtime.CompilerServices;


	/// <summary>
	/// Data table that can hold sub-tables and reports value changes.
	/// </summary>
	public class ValueTable : ValueStore
	{
		#region Transmitting Property Value Changed Events (Events)
		
		private ValueChangedHandler valueChanged;
		
		#endregion

		/// <summary>
		/// Holds the sub-tables by mapping name, kept apart from the values so that ClearValues can
		/// put them back afterwards.
		/// </summary>
		private Hashtable tables = new Hashtable();
		
		#region Constructors

		/// <summary>
		/// Creates a new instance of a data table.
		/// </summary>
		public ValueTable()
		{
		}

		#endregion

		#region Clearing values (Methods)

		/// <summary>
		/// Clears all in memory columns and values.
		/// </summary>
		public virtual void Clear()
		{
			// Clears the mappings, the values and the sub-tables, unlike ClearValues, which keeps
			// the mappings and the sub-tables.
			this.Mappings.Clear();
			this.values.Clear();

			tables.Clear();
		}
	
		/// <summary>
		/// Clears cached data, but keeps schema in memory.
		/// </summary>
		public virtual void ClearValues()
		{
			this.values.Clear();

			foreach (ValueTable table in this.tables.Values)
			{
				if (table.GetTableName() != null)
				{
					// Clearing the values also removed the sub-table entries, so each named
					// sub-table is stored again under its name before it is cleared in turn.
					base[table.GetTableName()] = table;
				}

				table.ClearValues();
			}
		}

		#endregion
		
		#region Bind table tree (Methods)
		/// <summary>
		/// Adds a sub-datatable
		/// </summary>
		public virtual void AddTable(PropertyMapping mapping, ValueTable table)
		{
			// The sub-table keeps its mapping name so that OnTableValueChanged can find the
			// mapping again when the sub-table reports a change.
			table.SetTableName( mapping.Name );

			this.Mappings.Add(mapping);
			
			base[mapping.Name] = table;
			
			this.tables[mapping.Name] = table;
			// Adding the same table twice subscribes twice, and its changes are then passed up
			// twice.
			table.valueChanged += new ValueChangedHandler(this.OnTableValueChanged);
		}
		
		/// <summary>
		/// Gets the datatable with the given name
		/// </summary>
		public virtual ValueTable GetTable(string name)
		{
			return (ValueTable)this.tables[name];
		}
		#endregion
		
		#region Inialize values (Methods)
		
		/// <summary>
		/// Initializes object values
		/// </summary>
		public virtual void InitializeValues(object source)
		{
			object value;
			ValueTable table;

			foreach (PropertyMapping mapping in this.Mappings)
			{
				if (mapping.PropertyInfo != null)
				{
					value = mapping.PropertyInfo.GetValue(source,null);

					// A mapped sub-table is filled from the property's value rather than replaced,
					// so the table instance and its subscription stay in place.
					if (this.tables.ContainsKey(mapping.Name))
					{
						table = GetTable(mapping.Name);
						base[mapping.Name] = table;
						table.InitializeValues(value);
					}
					else
					{
						base[mapping.Name] = value;
					}
				}
			}
		}
		#endregion

#region Hooking into PropertyValueChanged (Methods)

		/// <summary>
		/// Subscribes a handler that gets called whenever one of the 
		/// properties gets changed.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public void AddValueChanged(ValueChangedHandler handler)
		{
			this.valueChanged += handler;
		}

		/// <summary>
		/// Unsubscribes a handler.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		public void RemoveValueChanged(ValueChangedHandler handler)
		{
			this.valueChanged -= handler;
		}
		
		/// <summary>
		/// This is an event-handler that gets called whenever 
		/// a value gets changed.
		/// </summary>
		protected virtual void OnPropertyValueChanged( ChangeArgs args )
		{
			// Transmit to parent
			if ( this.valueChanged != null )
				this.valueChanged(this, args);
		}

		/// <summary>
		/// This is an event-handler that gets called whenever a value is set.
		/// </summary>
		protected override void OnSetValue( ValueAccess access )
		{
			// Read before the base call overwrites the entry, so the change event carries both the
			// old and the new value.
			object oldValue = base[access.Mapping.Name];
			
			base.OnSetValue(access);

			ChangeArgs args = new ChangeArgs(access.Mapping, oldValue, access.Value);
			
			this.OnPropertyValueChanged(args);		

		}
		#endregion
		
		#region Name (Methods)

		private string tableName;
		/// <summary>
		/// Name of table
		/// </summary>
		protected string GetTableName()
		{
			return this.tableName;
		}

		/// <summary>
		/// Name of table
		/// </summary>
		protected void SetTableName( string name )
		{
			this.tableName = name;
		}
		#endregion
		
		/// <summary>
		/// Sink PropertyValueChanged events from sub-tables
		/// </summary>
		private void OnTableValueChanged( object sender, ChangeArgs args )
			{
				ValueTable table = (ValueTable)sender;

				PropertyMapping mapping = this.Mappings.Find( table.GetTableName() );

				if (mapping != null)
				{
					// The mapping is replaced with the parent's mapping for the sub-table before
					// the change is passed on, so the parent's listeners see the change under that
					// name.
					args.Mapping = mapping;
					this.OnPropertyValueChanged(args);
				}
			}
	}
