using System;
using System.Collections;

/// <summary>
/// Stores a Hashtable as two arrays, its keys and its values, and gives the table back on load.
/// </summary>
[PersistentType("{50E550E1-2113-4F4B-BE36-D502A801F187}", 0, Dalriza.Model.Persistence.StoreStructureLayout.Variable)]
public class HashtableSurrogate : ISerializationSurrogate, IObjectReference, IObjectDataPersister, IObjectDataBinder
{
	private const string KeysField = "Keys";
	private const string ValuesField = "Values";

	private Hashtable table;
	private object[] keys;
	private object[] values;

	public HashtableSurrogate()
	{
	}

	public virtual void SetRealObject(object realObject)
	{
		table = (Hashtable)realObject;
	}

	public virtual StoreFieldType GetSaveObjectFieldType()
	{
		return StoreFieldType.Null;
	}

	public virtual object GetSaveObjectInstance()
	{
		return table;
	}

	public virtual bool PreSaveObjectData(StoredObject writer)
	{
		object[] tableKeys = new object[table.Count];
		object[] tableValues = new object[table.Count];
		table.Keys.CopyTo(tableKeys, 0);
		table.Values.CopyTo(tableValues, 0);
		writer.AddFieldData(KeysField, 0, tableKeys);
		writer.AddFieldData(ValuesField, 0, tableValues);
		return false;
	}

	public virtual void PostSaveObjectData(StoredObject writer)
	{
	}

	public virtual bool PerformAutomaticBinding(StructureDescriptorId structureId, string fieldName, int index)
	{
		return false;
	}

	public virtual void SetObjectData(StructureDescriptorId structureId, string fieldName, int index, object data, bool inPlace)
	{
		if (fieldName == KeysField)
			keys = (object[])data;
		else if (fieldName == ValuesField)
			values = (object[])data;
		if (keys != null && values != null)
		{
			Hashtable loaded = (Hashtable)GetRealObject();
			loaded.Clear();
			for (int i = 0; i < keys.Length; i++)
				loaded[keys[i]] = values[i];
		}
	}

	public virtual object GetRealObject()
	{
		if (table == null)
			table = new Hashtable();
		return table;
	}
}
