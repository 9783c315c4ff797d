[PersistentType("{3972DFF1-32A8-4d5c-9109-176C008F75E1}", 0, Dalriza.Model.Persistence.StoreStructureLayout.Variable)]
public class ArrayListStoreObject : ISerializationSurrogate, IObjectReference, IStoreFieldReader, IFieldDataLoader, IObjectDataPersister, IObjectDataBinder
{
	#region Fields 
	private System.Collections.ArrayList items;
	#endregion
	#region Codigo
	public ArrayListStoreObject()
	{
	}
	public virtual bool PreSaveObjectData(StoredObject writer)
	{
		if (items != null)
		{
			object[] values = new object[items.Count];
			items.CopyTo(values, 0);
			writer.AddFieldData(StringTable.a("\u001E;.;"), 0, values);
		}
		else
		{
			writer.AddFieldData(StringTable.a("\u001E;.;"), 0, null);
		}
		return false;
	}
	public virtual void PostSaveObjectData(StoredObject writer)
	{}
	public virtual bool PerformAutomaticBinding(StructureDescriptorId reader, string fieldName, int index)
	{
		return false;
	}
	public virtual void SetObjectData(StructureDescriptorId reader, string fieldName, int index, System.Object data, bool isReference)
	{
		if (data != null)
		{
			if (items == null)
			{
				items = new System.Collections.ArrayList((System.Array)data);
			}
			else
			{
				items.Clear();
				items.AddRange((System.Array)data);
			}
		}
	}
	public virtual void SetRealObject(System.Object realObject)
	{
		items = (System.Collections.ArrayList)realObject;
	}
	public virtual StoreFieldType GetStoreFieldType()
	{
		return StoreFieldType.Null;
	}
	public virtual System.Object GetFieldData(string fieldName, int index, StoreFieldType fieldType)
	{
		if (items != null)
		{
			return this;
		}
		return null;
	}
	public virtual System.Object GetSaveObjectInstance()
	{
		return items;
	}
	public virtual StoreFieldType GetSaveObjectFieldType()
	{
		return StoreFieldType.Null;
	}
	public virtual System.Object GetRealObject()
	{
		if (items == null)
		{
			items = new System.Collections.ArrayList();
		}
		return items;
	}
	public virtual System.Object LoadFieldData(System.Object value, string fieldName, int index, StoreFieldType fieldType, System.Object owner, System.Type targetType, bool isParentReference)
	{
		if (isParentReference)
		{
			throw new StoreFormatException(StringTable.a("$6e$9afm$>.m.*.>l&.o=&&m}&&.x+n;}+>$s.j/&*om$8$}*{'>~s&m-=l.><}>~m.8=.$l+):"));
		}
		if (value == null)
		{
			return null;
		}
		if (value is System.Collections.ArrayList)
		{
			return value;
		}
		throw new StoreFormatException(StringTable.a("$6e$9afm$>.m.*.>l&.o=&&m}&&.x+n;}+>$s.j/&*om$8$}*{'>~s&m-=l.><}>~m.8=.$l+):"));
	}
	#region Properties 
	private System.Collections.ArrayList Items{get{return items;}}
	#endregion
	#endregion
}
