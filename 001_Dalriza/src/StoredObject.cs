using System;
using System.Collections;
using Dalriza.Model.Persistence;

/// <summary>
/// Holds the field data of an object for layout-based storage, either following a fixed master structure or as a variable list of fields.
/// </summary>
[PersistentType("{C8E37A09-1A87-4854-88AC-BD2ACACFF9C7}", 0, StoreStructureLayout.Variable)]

public class StoredObject : IObjectDataBinder, IObjectDataPersister
{
	private StoreStructure master = null;
	private ArrayList fieldList = new ArrayList();
	private System.Collections.Hashtable fieldMap = new System.Collections.Hashtable();

	/// <summary>
	/// Construct a case where we are going to read data (Deserialize) into the structure above...
	/// </summary>
	public StoredObject()
	{
		master = null;
	}

	/// <summary>
	/// Constructs an object to hold data following the master structure.
	/// </summary>
	/// <param name="master"></param>
	public StoredObject(StoreStructure master)
	{
		fieldList = new ArrayList();
		fieldMap = new System.Collections.Hashtable();

		this.master = master;
		if (IsStoreStructureFixed)
		{
			foreach (StoreField field in this.master.Fields)
			{
				FieldData data = new FieldData( field, null, true );
				fieldList.Add(data);
				fieldMap[data.Name] = data;
			}
		}
	}

	/// <summary>
	/// Add data to a value object...
	/// </summary>
	/// <param name="iField"></param>
	/// <param name="value"></param>
	public virtual void AddFieldData(StoreField iField, object value)
	{
		StoreFieldType targetType = StoreFieldType.FromValue(value);

		if( IsStoreStructureFixed )
			SetFieldData( iField.Name, iField.DataType, value );
		else
			fieldList.Add( new FieldData( iField, value, false ) );
	}

	/// <summary>
	/// Add data to a value object...
	/// </summary>
	/// <param name="iField"></param>
	/// <param name="value"></param>
	/// <param name="i"></param>
	public virtual void AddFieldData(string iField, int i, object value)
	{
		if( IsStoreStructureFixed )
			SetFieldData( iField, i, value );
		else
			fieldList.Add( new FieldData( iField, i, value ) );
	}

	/// <summary>
	/// Returns an object containing the field value...
	/// </summary>
	/// <param name="iName"></param>
	/// <returns></returns>
	public virtual object GetFieldData(string iName)
	{
		FieldData di = (FieldData) fieldMap[iName];
		return di == null ? null : di.Value;
	}


	/// <summary>
	/// Returns the value of the field, based on a field name, together with its data type.
	/// </summary>
	/// <param name="iName"></param>
	/// <param name="egType"></param>
	/// <returns></returns>
	public virtual object GetFieldData(string iName, out int egType)
	{
		egType = 0;
		FieldData di = (FieldData) fieldMap[iName];
		if (di != null)
		{
			egType = di.DataType;
			return di.Value;
		}
		return null;
	}

	/// <summary>
	/// Returns whether the value type contains a value for the given field...
	/// </summary>
	/// <param name="iName"></param>
	/// <returns></returns>
	public virtual bool HasFieldData(string iName)
	{
		return fieldMap.ContainsKey(iName);
	}

	/// <summary>
	/// Implements (IObjectDataBinder) interface.
	/// </summary>
	/// <param name="oType"></param>
	/// <param name="iName"></param>
	/// <param name="egType"></param>
	/// <returns></returns>
	bool IObjectDataBinder.PerformAutomaticBinding(StructureDescriptorId oType, string iName, int egType)
	{
		return false;
	}

	/// <summary>
	/// Implements (IObjectDataBinder) interface.
	/// </summary>
	/// <param name="oType"></param>
	/// <param name="iName"></param>
	/// <param name="egType"></param>
	/// <param name="value"></param>
	/// <param name="bManaged"></param>
	void IObjectDataBinder.SetObjectData(	StructureDescriptorId oType, string iName, int egType, 
		object value, bool bManaged)
	{		
		AddFieldData(iName,egType,value);
	}

	/// <summary>
	/// Implements (IObjectDataPersister) interface.
	/// </summary>
	/// <param name="i"></param>
	/// <returns></returns>
	bool IObjectDataPersister.PreSaveObjectData(StoredObject i)
	{
		foreach (FieldData field in fieldList)
		{
			i.AddFieldData(field.Name, field.DataType, field.Value);
		}
		return false;
	}

	/// <summary>
	/// Implements (IObjectDataPersister) interface.
	/// </summary>
	/// <param name="i"></param>
	void IObjectDataPersister.PostSaveObjectData(StoredObject i)
	{

	}

	/// <summary>
	/// Set field data (updating)...
	/// </summary>
	/// <param name="iName"></param>
	/// <param name="egType"></param>
	/// <param name="value"></param>
	protected virtual void SetFieldData(string iName, int egType, object value)
	{
		FieldData data = (FieldData)fieldMap[iName];
		if (null == data)
			throw new StoreFormatException(string.Format(StringTable.GetString("ېہӹ֌כ۩گӹ \"$ۧʵ ƫɘʹ͉̽̉ǵέ̉̕ʹ̽ǵ̀̉"), iName));
		if (data.DataType != egType)
			throw new StoreFormatException(string.Format(StringTable.GetString("ېہӹ֌כ۩گӹ \"$ۧʵͯƍˇ͙̉̕͝Ʊ͉̉ʾ ޔּ̈́̉ޔ̔߈̔$!$ۧʵ̝̅ƍˇ͙̉̕͝Ʊ͉̉ʾۮۮ̔̈́̉Ӱܼ̔̈́̉װ!!"), iName));

		StoreFieldType dfd = StoreFieldType.FromValue(value);
		if( !dfd.IsCompatibleWith(data.FieldType) && !( value is ISerializationSurrogate ) )	//Check that the one stored is a supertype of the one expected...
		{
			if( ! ( value == null && (data.FieldType.IsNullable || data.FieldType.HasExtension) 
				)
				)
				//May be null if a converter is installed.
				throw new StoreFormatException(string.Format(StringTable.GetString("۝ܜ̯͇͗͞ǯƙ̯Ʃ̓̈́̉͌̎͞ԕͯܭ߈̈́̉۸˝ʷ̯͢ˇ͙̉̕͝Ʊ͉̉ʾܴ!!"
				), iName));
		}

		data.Value = value;
	}

	/// <summary>
	/// Returns an array of fields from this struct...
	/// </summary>
	public FieldData[] Fields
	{
		get
		{
			FieldData[] outFields = new FieldData[fieldList.Count];
			fieldList.CopyTo(outFields);
			return outFields;
		}
	}

	/// <summary>
	/// Tests whether the value object refers to fixed fields (a complete object)
	/// </summary>
	public bool IsStoreStructureFixed
	{
		get
		{
			return master != null && master.Layout == StoreStructureLayout.Fixed;
		}
	}
}
