/*
 * Drives saving and loading of object graphs and leaves the byte layout of each value kind to a
 * subclass through abstract Write and Read overloads. Save, Load and the IStoreStream and
 * IStoreObjectStream members all funnel into protected virtual methods, so helper types such as
 * ObjectRecord and StoreFieldType are handed this formatter while a stream is attached. SaveObject
 * writes the field type first; values that are not fixed-size then get a record type byte, and an
 * instance already written becomes a Reference record holding its id. Writing numbers instances
 * and descriptors through id generators, and reading maps ids back to them through ObjectManager
 * tables.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using Dalriza.Model.Persistence;
using Dalriza.Model.Persistence.Impl;

public abstract class StoreFormatter : IStreamSerializer, IStoreObjectStream, IStoreStream
{
	/// <summary>
	/// The shared selector supplies surrogates for ArrayList and Hashtable. A selector set through
	/// SurrogateSelector is asked first, and the shared one is the fallback.
	/// </summary>
	public StoreFormatter()
	{
		// DefaultBinder is the initial binder; if Binder is set to null, CreateLoadingObject falls
		// back to StoredObject.
		Binder = new DefaultBinder();
		sharedSurrogateSelector = new ChainedSurrogateSelector();
		sharedSurrogateSelector.AddSurrogate(typeof(System.Collections.ArrayList),new ArrayListStoreObject());
		sharedSurrogateSelector.AddSurrogate(typeof(System.Collections.Hashtable),new HashtableSurrogate());
	}

	/// <summary>
	/// Returns true when either selector has a surrogate for the type; the shared one is asked only
	/// when the user selector is unset or answered false.
	/// </summary>
	public virtual bool HasSurrogate(Type type)
	{
		bool ret = false;
		if (this.SurrogateSelector != null)
			ret = SurrogateSelector.HasSurrogate (type);

		if (!ret)
			ret = sharedSurrogateSelector.HasSurrogate (type);

		return ret;
	}

	public virtual void Save(Stream serializationStream, object graph)
	{
		// The stream is attached for the whole save and detached in finally, even when saving
		// throws. Subclasses build their writer in the AttachedStream setter, so this assignment
		// must come before SaveObject.
		AttachedStream = serializationStream;
		try
		{
			SaveObject(graph);
		}
		finally
		{
			AttachedStream = null;
		}
	}

	public virtual void Load(Stream serializationStream, object graph)
	{
		// StartLoading runs before the stream is attached, so the id tables are reset only when
		// the stream changes. On a repeat stream, a Reference record can resolve to an object
		// loaded by an earlier call.
		StartLoading(serializationStream);
		AttachedStream = serializationStream;
		try
		{
			// Fills the caller's object instead of creating one; LoadExistingObject decides which
			// record types it accepts.
			LoadExistingObject(graph);
		}
		finally
		{
			AttachedStream = null;
		}
	}

	public virtual object Load(Stream serializationStream)
	{
		object ret = null;
		StartLoading(serializationStream);
		AttachedStream = serializationStream;
		try
		{
			ret = LoadObject();
		}
		finally
		{
			AttachedStream = null;
		}

		return ret;
	}

	// A stream numbers its objects and descriptors from the start, so loading another stream forgets
	// what the one before registered; loads from one stream share their registrations.
	private void StartLoading(Stream serializationStream)
	{
		// The comparison is by reference, so a new Stream over the same data still resets the
		// tables.
		if (serializationStream == loadedStream)
			return;
		loadedStream = serializationStream;
		loadObjectIDManager = new ObjectManager(null, new StreamingContext(StreamingContextStates.Persistence));
		// Only the read-only descriptor table is reset here;
		// readOrWriteStoreStructureDescriptorIDMapper keeps its entries for the formatter's
		// lifetime.
		readOnlyStoreStructureDescriptorIDMapper = new ObjectManager(null, new StreamingContext(StreamingContextStates.Persistence));
	}

	/// <summary>
	/// The explicit interface members below only forward to the protected virtual methods. A
	/// subclass changes behaviour by overriding those methods, and outside callers reach them only
	/// through the interfaces.
	/// </summary>
	StoreRecordType IStoreObjectStream.ReadRecordType()
	{
		return ReadRecordType();
	}

	void IStoreObjectStream.WriteRecordType(StoreRecordType recordType)
	{
		WriteRecordType(recordType);
	}

	ObjectId IStoreObjectStream.GetStoreStructureInstanceId(object obj, out bool alreadyExist)
	{
		return GetStoreStructureInstanceId(obj, out alreadyExist);
	}

	void IStoreObjectStream.WriteStoreStructureReference(ObjectId objectId)
	{
		WriteStoreStructureReference(objectId);
	}

	void IStoreObjectStream.WriteStoreStructureNullReference()
	{
		WriteStoreStructureNullReference();
	}

	StructureId IStoreObjectStream.GetStoreStructureDescriptorId(ObjectRecord persistor, out bool alreadyExist)
	{
		return GetStoreStructureDescriptorId(persistor, out alreadyExist);
	}

	void IStoreObjectStream.WriteStoreStructureId(StructureDescriptorId objectId)
	{
		WriteStoreStructureId(objectId);
	}

	void IStoreObjectStream.WriteStoreStructureDescriptorId(StructureId id)
	{
		WriteStoreStructureDescriptorId(id);
	}

	StructureId IStoreObjectStream.ReadStoreStructureDescriptorId()
	{
		return ReadStoreStructureDescriptorId();
	}

	void IStoreObjectStream.RegisterStoreStructureDescriptor(StoreStructure descriptor, bool readOnly)
	{
		RegisterStoreStructureDescriptor(descriptor, readOnly);
	}

	StoreStructure IStoreObjectStream.GetRegisteredStoreStructureDescriptor(StructureId descriptorId, bool readOnly)
	{
		return GetRegisteredStoreStructureDescriptor(descriptorId, readOnly);
	}

	void IStoreObjectStream.WriteStoreStructureDescriptor(ObjectRecord persistor, StoreStructure descriptor)
	{
		WriteStoreStructureDescriptor(persistor, descriptor);
	}

	void IStoreObjectStream.SaveFieldData(ObjectRecord persistor, FieldData fieldValues)
	{
		SaveFieldData(persistor, fieldValues);
	}

	StructureDescriptorId IStoreObjectStream.ReadStoreStructureId()
	{
		return ReadStoreStructureId();
	}

	ObjectId IStoreObjectStream.ReadStoreStructureInstanceId()
	{
		return ReadStoreStructureInstanceId();
	}

	void IStoreObjectStream.WriteStoreStructureInstanceId(ObjectId id)
	{
		WriteStoreStructureInstanceId(id);
	}

	object IStoreObjectStream.CreateLoadingObject(StructureDescriptorId storeStructureId)
	{
		return CreateLoadingObject(storeStructureId);
	}

	void IStoreObjectStream.RegisterObject(ObjectId objectId, object obj)
	{
		RegisterObject(objectId, obj);
	}

	object IStoreObjectStream.GetRegisteredObjectInstance(ObjectId objectId)
	{
		return GetRegisteredObjectInstance(objectId);
	}

	void IStoreObjectStream.GenerateException(Exception exception, bool critical)
	{
		GenerateException(exception, critical);
	}

	void IStoreStream.Write(bool val)
	{
		Write(val);
	}
	void IStoreStream.Write(byte val)
	{
		Write(val);
	}
	void IStoreStream.Write(sbyte val)
	{
		Write(val);
	}
	void IStoreStream.Write(char val)
	{
		Write(val);
	}
	void IStoreStream.Write(DateTime val)
	{
		Write(val);
	}
	void IStoreStream.Write(decimal val)
	{
		Write(val);
	}
	void IStoreStream.Write(double val)
	{
		Write(val);
	}
	void IStoreStream.Write(short val)
	{
		Write(val);
	}
	void IStoreStream.Write(int val)
	{
		Write(val);
	}
	void IStoreStream.Write(long val)
	{
		Write(val);
	}
	void IStoreStream.Write(ushort val)
	{
		Write(val);
	}
	void IStoreStream.Write(uint val)
	{
		Write(val);
	}
	void IStoreStream.Write(ulong val)
	{
		Write(val);
	}
	void IStoreStream.Write(float val)
	{
		Write(val);
	}
	void IStoreStream.Write(string val)
	{
		Write(val);
	}
	void IStoreStream.Write(Enum val)
	{
		Write(val);
	}
	void IStoreStream.Write(System.Drawing.Color val)
	{
		Write(val);
	}
	void IStoreStream.Write(System.Drawing.Point val)
	{
		Write(val);
	}
	void IStoreStream.Write(System.Drawing.PointF val)
	{
		Write(val);
	}
	void IStoreStream.Write(System.Drawing.Rectangle val)
	{
		Write(val);
	}
	void IStoreStream.Write(System.Drawing.RectangleF val)
	{
		Write(val);
	}
	void IStoreStream.Write(System.Drawing.Size val)
	{
		Write(val);
	}
	void IStoreStream.Write(System.Drawing.SizeF val)
	{
		Write(val);
	}
	void IStoreStream.Write(byte[] buf)
	{
		Write(buf);
	}
	void IStoreStream.WriteRawBytes(byte[] buf)
	{
		WriteRawBytes(buf);
	}
	void IStoreStream.Write(System.Guid val)
	{
		Write(val);
	}
	void IStoreStream.WriteCount(int val)
	{
		WriteCount(val);
	}
	void IStoreStream.WriteID(long val)
	{
		WriteID(val);
	}
	/// <summary>
	/// Reads are exposed under the value names (Boolean, Int, Color and so on) and map one-to-one
	/// onto the Read methods.
	/// </summary>
	bool IStoreStream.Boolean()
	{
		return ReadBoolean();
	}
	byte IStoreStream.Byte()
	{
		return ReadByte();
	}
	sbyte IStoreStream.SByte()
	{
		return ReadSByte();
	}
	char IStoreStream.Char()
	{
		return ReadChar();
	}
	DateTime IStoreStream.DateTime()
	{
		return ReadDateTime();
	}
	decimal IStoreStream.Decimal()
	{
		return ReadDecimal();
	}
	double IStoreStream.Double()
	{
		return ReadDouble();
	}
	short IStoreStream.Short()
	{
		return ReadShort();
	}
	int IStoreStream.Int()
	{
		return ReadInt();
	}
	long IStoreStream.Long()
	{
		return ReadLong();
	}
	ushort IStoreStream.UShort()
	{
		return ReadUShort();
	}
	uint IStoreStream.UInt()
	{
		return ReadUInt();
	}
	ulong IStoreStream.ULong()
	{
		return ReadULong();
	}
	float IStoreStream.Float()
	{
		return ReadFloat();
	}
	string IStoreStream.String()
	{
		return ReadString();
	}
	object IStoreStream.Enum(Type enumType)
	{
		return ReadEnum(enumType);
	}
	System.Drawing.Color IStoreStream.Color()
	{
		return ReadColor();
	}
	System.Drawing.Point IStoreStream.Point()
	{
		return ReadPoint();
	}
	System.Drawing.PointF IStoreStream.PointF()
	{
		return ReadPointF();
	}
	System.Drawing.Rectangle IStoreStream.Rectangle()
	{
		return ReadRectangle();
	}
	System.Drawing.RectangleF IStoreStream.RectangleF()
	{
		return ReadRectangleF();
	}
	System.Drawing.Size IStoreStream.Size()
	{
		return ReadSize();
	}
	System.Drawing.SizeF IStoreStream.SizeF()
	{
		return ReadSizeF();
	}
	System.Guid IStoreStream.Guid()
	{
		return ReadGuid();
	}
	byte[] IStoreStream.Binary()
	{
		return ReadBinary();
	}
	byte[] IStoreStream.ReadRawBytes(int length)
	{
		return ReadRawBytes(length);
	}
	int IStoreStream.ReadCount()
	{
		return ReadCount();
	}
	long IStoreStream.ReadID()
	{
		return ReadID();
	}

	void IStoreStream.SaveObject(object obj)
	{
		SaveObject(obj);
	}

	void IStoreStream.LoadExistingObject(object obj)
	{
		LoadExistingObject(obj);
	}

	object IStoreStream.LoadObject()
	{
		return LoadObject();
	}

	/// <summary>
	/// Each Read method must consume exactly the bytes of its Write counterpart, because SaveObject
	/// and LoadObject rely on the stream staying aligned from one value to the next.
	/// </summary>
	protected abstract void Write(bool val);
	protected abstract void Write(byte val);
	protected abstract void Write(sbyte val);
	protected abstract void Write(char val);
	protected abstract void Write(DateTime val);
	protected abstract void Write(decimal val);
	protected abstract void Write(double val);
	protected abstract void Write(short val);
	protected abstract void Write(int val);
	protected abstract void Write(long val);
	protected abstract void Write(ushort val);
	protected abstract void Write(uint val);
	protected abstract void Write(ulong val);
	protected abstract void Write(float val);
	protected abstract void Write(string val);
	protected abstract void Write(Enum val);
	protected abstract void Write(System.Drawing.Color val);
	protected abstract void Write(System.Drawing.Point val);
	protected abstract void Write(System.Drawing.PointF val);
	protected abstract void Write(System.Drawing.Rectangle val);
	protected abstract void Write(System.Drawing.RectangleF val);
	protected abstract void Write(System.Drawing.Size val);
	protected abstract void Write(System.Drawing.SizeF val);
	protected abstract void Write(byte[] buf);
	protected abstract void WriteRawBytes(byte[] buf);
	protected abstract void Write(System.Guid val);
	protected abstract bool ReadBoolean();
	protected abstract byte ReadByte();
	protected abstract sbyte ReadSByte();
	protected abstract char ReadChar();
	protected abstract DateTime ReadDateTime();
	protected abstract decimal ReadDecimal();
	protected abstract double ReadDouble();
	protected abstract short ReadShort();
	protected abstract int ReadInt();
	protected abstract long ReadLong();
	protected abstract ushort ReadUShort();
	protected abstract uint ReadUInt();
	protected abstract ulong ReadULong();
	protected abstract float ReadFloat();
	protected abstract string ReadString();
	protected abstract object ReadEnum(Type enumType);
	protected abstract System.Drawing.Color ReadColor();
	protected abstract System.Drawing.Point ReadPoint();
	protected abstract System.Drawing.PointF ReadPointF();
	protected abstract System.Drawing.Rectangle ReadRectangle();
	protected abstract System.Drawing.RectangleF ReadRectangleF();
	protected abstract System.Drawing.Size ReadSize();
	protected abstract System.Drawing.SizeF ReadSizeF();
	protected abstract System.Guid ReadGuid();
	protected abstract byte[] ReadBinary();
	protected abstract byte[] ReadRawBytes(int length);

	/// <summary>
	/// The user selector takes precedence, so a user surrogate for ArrayList or Hashtable replaces
	/// the built-in one. The shared selector is asked only when the user selector returns nothing.
	/// The out selector is ignored.
	/// </summary>
	protected virtual ISerializationSurrogate GetSurrogate(Type type)
	{
		ISerializationSurrogate surrogate = null;
		if (SurrogateSelector != null)
		{
			ISurrogateSelector selector;
			surrogate = SurrogateSelector.GetSurrogate(type,out selector);
		}

		if (surrogate == null)
		{
			ISurrogateSelector selector;
			surrogate = sharedSurrogateSelector.GetSurrogate(type, out selector);
		}

		return surrogate;
	}

	protected virtual StoreFieldType ReadStoreFieldType()
	{
		return StoreFieldType.ReadFrom(this);
	}
	
	protected virtual void SaveObject(object obj)
	{
		// A surrogate stands in for the object: it is given the real object, is then saved in its
		// place, and may choose the field type that is written.
		if (null != obj)
		{
			ISerializationSurrogate surrogate = this.GetSurrogate (obj.GetType ());
			if (null != surrogate)
			{
				surrogate.SetRealObject(obj);
				obj = surrogate;
			}
		}

		// The field type is written first even for null, because LoadObject and LoadExistingObject
		// read it before anything else.
		StoreFieldType fieldType = StoreFieldType.FromValue(obj);
		if (obj is ISerializationSurrogate)
			fieldType = ((ISerializationSurrogate)obj).GetSaveObjectFieldType();
		fieldType.WriteTo(this);
		// Null writes only the field type and a NullReference record byte.
		if(null == obj)
		{
			WriteStoreStructureNullReference();
		}
		else if (fieldType.IsFixedSize)
		{
			// Fixed-size values are written inline with no record type or id, so two equal values
			// are never shared; LoadObject reads them back through ReadPrimitiveValue.
			WritePrimitiveValue(obj, fieldType);
		}
		else
		{
			bool bAlreadyExist;
			ObjectId objId;

			// Only nullable types get an instance id. When a surrogate stands in, identity comes
			// from GetSaveObjectInstance and not from the surrogate itself.
			if (fieldType.IsNullable)
			{
				object objToRegister = obj;
				if (obj is ISerializationSurrogate)
					objToRegister = ((ISerializationSurrogate)obj).GetSaveObjectInstance();
				objId = GetStoreStructureInstanceId(objToRegister, out bAlreadyExist);
			}
			else
			{
				// Other variable-size values get ObjectId.Empty and are never treated as already
				// written, so each occurrence is saved in full.
				objId = ObjectId.Empty;
				bAlreadyExist = false;
			}

			// The id is assigned before the contents are written. A nested reference back to an
			// object still being saved therefore becomes a Reference record, which ends cycles.
			if(bAlreadyExist)
			{
				WriteStoreStructureReference(objId);
			}
			else if (fieldType.IsArray)
			{
				// The record order is type byte, instance id, then contents, and LoadObject reads
				// them in the same order.
				WriteRecordType(StoreRecordType.NewArray);
				WriteStoreStructureInstanceId(objId);
				fieldType.WriteArray((System.Array)obj, this);
			}
			else if (fieldType.IsString)
			{
				WriteRecordType(StoreRecordType.NewString);
				WriteStoreStructureInstanceId(objId);
				fieldType.WriteString(obj, this);
			}
			else
			{
				// Everything else is written by ObjectRecord, which is handed this formatter as
				// its stream.
				ObjectRecord persistor = new ObjectRecord (objId, obj);
				persistor.Save (this, fieldType);
			}
		}
	}

	protected virtual void LoadExistingObject(object obj)
	{
		// Value types are rejected because only a boxed copy would be filled, not the caller's
		// value.
		if (null == obj || obj.GetType().IsValueType)
		{
			GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreReader_ExistingObjetNonNull)),false);
			return;
		}

		StoreFieldType objectFieldType = ReadStoreFieldType();
		// Only nullable or array field types are followed by a record type byte; anything else
		// cannot be loaded into an existing object.
		if (objectFieldType.IsNullable || objectFieldType.IsArray)
		{
			StoreRecordType recordType;
			recordType = ReadRecordType();
			// Only a new-instance record fills obj; ObjectRecord is given the caller's object and
			// the record type.
			if (recordType == StoreRecordType.NewInstance || recordType == StoreRecordType.NewInstanceWithDescriptor)
			{
				ObjectRecord persistor = new ObjectRecord(obj, recordType);
				persistor.Load(this, objectFieldType);
			}
			else if (recordType == StoreRecordType.Reference)
			{
				// A Reference is reported as critical. If an override of GenerateException lets it
				// pass, the instance id of a nullable type is still read so that the stream stays
				// aligned.
				this.GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreReader_NoReferenceWithExistingObject)),true);
				if (objectFieldType.IsNullable)
				{
					this.ReadStoreStructureInstanceId();
				}
			}
			else if (recordType == StoreRecordType.NullReference)
			{
				this.GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreReader_NoNullReferenceWithExistingObject)),true);
			}
			else if (recordType == StoreRecordType.NewArray)
			{
				this.GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreReader_NoArrayWithExistingObject)),false);
			}
			else if (recordType == StoreRecordType.NewString)
			{
				this.GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreReader_NoStringWithExistingObject)),false);
			}
			else
			{
				GenerateException(new StoreFormatException(String.Format(StringTable.Get(StringTable.StoreReader_BadTypeCode),(byte)recordType)),false);
			}
		}
		else
		{
			GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreReader_NoValueTypeWithExistingObject)),false);
		}
	}

	/// <summary>
	/// Returns a newly built graph; the field type decides whether a record type byte follows or a
	/// primitive value is read inline. Reference records resolve only to objects registered earlier
	/// from the same stream.
	/// </summary>
	protected virtual object LoadObject()
	{
		object ret = null;

		StoreFieldType objectFieldType = ReadStoreFieldType();

		if (objectFieldType.IsNullable || objectFieldType.IsArray)
		{
			StoreRecordType recordType;
			recordType = ReadRecordType();
			switch(recordType)
			{
				case StoreRecordType.NullReference:
					return null;
				case StoreRecordType.Reference:
					ObjectId objectId;
					objectId = ReadStoreStructureInstanceId();
					ret = GetRegisteredObjectInstance(objectId);
					// An unknown id is critical; if GenerateException is overridden to continue,
					// null is returned.
					if (null == ret)
						GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreReader_RefereneceNotUnknown)),true);
					// A registered object that implements IObjectReference is replaced by its real
					// object on each reference.
					if (ret is IObjectReference)
						ret = ((IObjectReference)ret).GetRealObject ();
					break;
				case StoreRecordType.NewInstanceWithDescriptor:
				case StoreRecordType.NewInstance:
					ObjectRecord persistor = new ObjectRecord(recordType);
					ret = persistor.Load(this, objectFieldType);
					break;
				case StoreRecordType.NewString:
					ObjectId stringId;
					// The id precedes the string, as in SaveObject, and the string is registered
					// so that later Reference records return the same instance.
					stringId = ReadStoreStructureInstanceId ();
					ret = objectFieldType.ReadString (this);
					RegisterObject (stringId, ret);
					break;
				case StoreRecordType.NewArray:
					ObjectId arrayId;
					arrayId = ReadStoreStructureInstanceId ();
					// The array is registered after its shape is read but before its items. An
					// item that refers back to the array, such as an object[] containing itself,
					// therefore resolves instead of failing as unknown.
					ret = objectFieldType.ReadArray (this);
					RegisterObject(arrayId, ret);
					objectFieldType.ReadArrayItems((System.Array)ret, this);
					break;
				default:
					GenerateException(new StoreFormatException(String.Format(StringTable.Get(StringTable.StoreReader_BadTypeCode),(byte)recordType)),false);
					break;
			}
		}
		else if (objectFieldType.IsStruct)
		{
			GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreReader_NoValueTypeWithoutExistingObject)),false);
		}
		else
		{
			ret = ReadPrimitiveValue(objectFieldType);				
		}

		return ret;
	}

	
	protected virtual void GenerateException(Exception exception, bool critical)
	{
		// Throwing an exception is on implementation that can be override.
		// For example, when some incoherence are found in the serialzed
		// stream but they can be ingnored, we can choose to ingnore the
		// exception or rethrow it depending to a critical flag.
		throw exception;
	}

	protected virtual StoreRecordType ReadRecordType()
	{
		// One byte per record type. The callers' final branches report unknown codes as
		// BadTypeCode.
		return (StoreRecordType)ReadByte();
	}

	protected virtual void WriteRecordType(StoreRecordType recordType)
	{
		Write((byte)recordType);
	}

	protected virtual void WritePrimitiveValue(object obj, StoreFieldType fieldType)
	{
		fieldType.WriteObject(obj,this);
	}

	protected virtual object ReadPrimitiveValue(StoreFieldType fieldType)
	{
		// Only fixed-size field types have an inline value; any other field type reaching here is
		// a format error.
		if (fieldType.IsFixedSize)
			return fieldType.ReadObject(this);
		
		GenerateException(new StoreFormatException(StringTable.Get(StringTable.StoreReader_InvalidPrimitiveValueType)),false);
		return null;
	}

	protected virtual ObjectId GetStoreStructureInstanceId(object obj, out bool alreadyExist)
	{
		bool newObj;
		// ObjectIDGenerator numbers instances by reference starting from 1. It lives as long as
		// the formatter, not one Save call, so an object written by an earlier Save on this
		// formatter is also written as a Reference.
		long idValue = objectIDGenerator.GetId(obj,out newObj);
		alreadyExist = !newObj;
		return new ObjectId(idValue);
	}

	protected virtual void WriteStoreStructureReference(ObjectId objectId)
	{
		WriteRecordType(StoreRecordType.Reference);
		objectId.Write(this);
	}

	protected virtual void WriteStoreStructureNullReference()
	{
		WriteRecordType(StoreRecordType.NullReference);
	}

	protected virtual StructureId GetStoreStructureDescriptorId(ObjectRecord persistor, out bool alreadyExist)
	{
		// Ids are keyed on persistor.Structure, so records that share a structure share one
		// descriptor id.
		return descriptorIdGenerator.GetId(persistor.Structure,out alreadyExist);
	}

	protected virtual void WriteStoreStructureId(StructureDescriptorId objectId)
	{
		objectId.Write(this);
	}

	protected virtual void WriteStoreStructureDescriptorId(StructureId id)
	{
		id.Write(this);
	}

	protected virtual StructureId ReadStoreStructureDescriptorId()
	{
		return StructureId.Read(this);
	}

	protected virtual void RegisterStoreStructureDescriptor(StoreStructure descriptor, bool readOnly)
	{
		// The read-only table is reset for each newly loaded stream, while the other lasts as long
		// as the formatter. Both are keyed on descriptor.StoreId.Id, which ObjectManager requires
		// to be above zero.
		if (readOnly)
			readOnlyStoreStructureDescriptorIDMapper.RegisterObject (descriptor, descriptor.StoreId.Id);
		else
			readOrWriteStoreStructureDescriptorIDMapper.RegisterObject(descriptor,descriptor.StoreId.Id);
	}

	protected virtual StoreStructure GetRegisteredStoreStructureDescriptor(StructureId descriptorId, bool readOnly)
	{
		if (readOnly)
			return readOnlyStoreStructureDescriptorIDMapper.GetObject (descriptorId.Id) as StoreStructure;
		else
			return readOrWriteStoreStructureDescriptorIDMapper.GetObject(descriptorId.Id) as StoreStructure;
	}

	protected virtual void WriteStoreStructureDescriptor(ObjectRecord persistor, StoreStructure descriptor)
	{
		descriptor.Save(this,persistor);
	}

	protected virtual void SaveFieldData(ObjectRecord persistor, FieldData fieldValues)
	{
		fieldValues.SaveFieldData(this, persistor.Descriptor.Layout == StoreStructureLayout.Fixed);
	}

	protected virtual StructureDescriptorId ReadStoreStructureId()
	{
		return StructureDescriptorId.Read(this);
	}

	protected virtual ObjectId ReadStoreStructureInstanceId()
	{
		return ObjectId.Read(this);
	}

	protected virtual void WriteStoreStructureInstanceId(ObjectId id)
	{
		id.Write(this);
	}

	protected virtual object CreateLoadingObject(StructureDescriptorId storeStructureId)
	{
		object obj = null;

		// If there is no binder, or the binder returns null for this structure id, a StoredObject
		// is used, so this method never returns null.
		if (Binder != null)
			obj = Binder.CreateObject(storeStructureId);

		if (obj==null)
			obj = new StoredObject( );

		return obj;
	}

	protected virtual void RegisterObject(ObjectId objectId, object obj)
	{
		if (obj != null)
		{
			// Null and boxed value types are not registered, so Reference records can resolve only
			// to reference-type instances.
			if (obj.GetType().IsValueType)
				return;

			loadObjectIDManager.RegisterObject(obj,objectId.Id);
		}
	}

	protected virtual object GetRegisteredObjectInstance(ObjectId objectId)
	{
		// Returns null for an id not registered from the current stream, and LoadObject treats
		// that as critical.
		return loadObjectIDManager.GetObject(objectId.Id);
	}

	/// <summary>
	/// Counts below 0xFFFF take one ushort; 0xFFFF is an escape that means a four-byte int follows.
	/// For example, 10 is written as ushort 10, while 65535 or 100000 is written as 0xFFFF plus the
	/// int. A negative count such as -1 also takes the escaped form, so ReadCount returns it
	/// unchanged.
	/// </summary>
	protected virtual void WriteCount(int count)
	{
		if (count < 0)
		{
			Write((ushort)0xFFFF);
			Write(count);
		}
		else if (count < 0xFFFF)
		{
			Write((ushort)count);
		}
		else
		{
			Write((ushort)0xFFFF);
			Write(count);
		}
	}

	/// <summary>
	/// IDs use three widths. Values below 0xFFFF take one ushort. Values below 0xFFFFFFFF take the
	/// 0xFFFF marker and then a uint, so 70000 becomes 0xFFFF then uint 70000. Larger and negative
	/// IDs take both markers and then a long, which ReadID returns intact.
	/// </summary>
	protected virtual void WriteID(long objectId)
	{
		if (objectId < 0)
		{
			Write((ushort)0xFFFF);
			// 0xFFFFFFFF is a uint literal, so this calls the uint overload, which ReadID reads
			// back with ReadUInt.
			Write(0xFFFFFFFF);
			Write(objectId);
		}
		else if (objectId < 0xFFFFL)
		{
			Write((ushort)objectId);
		}
		else if (objectId < 0xFFFFFFFFL)
		{
			Write((ushort)0xFFFF);
			Write((uint)objectId);
		}
		else
		{
			Write((ushort)0xFFFF);
			Write(0xFFFFFFFF);
			Write(objectId);
		}
	}

	protected virtual int ReadCount()
	{
		ushort firstShort = ReadUShort();
		if (firstShort == 0xFFFF)
		{
			return ReadInt();
		}
		else
		{
			return firstShort;
		}
	}

	protected virtual long ReadID()
	{
		// Undoes WriteID: each all-ones marker means a wider value follows, so 0xFFFF followed by
		// uint 70000 returns 70000.
		ushort firstShort = ReadUShort();
		if (firstShort == 0xFFFF)
		{
			uint firstInt = ReadUInt();
			if (firstInt == 0xFFFFFFFF)
			{
				return ReadLong();
			}
			else
			{
				return firstInt;
			}
		}
		else
		{
			return firstShort;
		}
	}

	public virtual IObjectBinder Binder
	{
		get { return binder; }
		set { binder = value; }
	}

	public virtual ISurrogateSelector SurrogateSelector
	{
		get { return surrogateSelector; }
		set { surrogateSelector = value; }
	}

	/// <summary>
	/// The base only stores the stream. Subclasses override this to bind their readers and writers,
	/// which is why Save and Load set it before each call and clear it afterwards.
	/// </summary>
	protected virtual Stream AttachedStream
	{
		get { return stream; }
		set { stream = value; } 
	}


	private Stream stream;
	/// <summary>
	/// The last stream passed to Load, kept after it is detached so that StartLoading can tell a
	/// repeat stream from a new one.
	/// </summary>
	private Stream loadedStream;
	private IObjectBinder binder;

	private ObjectIDGenerator objectIDGenerator = new ObjectIDGenerator();

	private ISurrogateSelector surrogateSelector;
	private ChainedSurrogateSelector sharedSurrogateSelector;
	private DescriptorIdGenerator descriptorIdGenerator = new DescriptorIdGenerator();


	/// <summary>
	/// Maps instance ids read from the stream to loaded objects; StartLoading replaces it for each
	/// new stream.
	/// </summary>
	private ObjectManager loadObjectIDManager = new ObjectManager(null, new StreamingContext(StreamingContextStates.Persistence));

	/// <summary>
	/// This descriptor table is not reset by StartLoading.
	/// </summary>
	ObjectManager readOrWriteStoreStructureDescriptorIDMapper = new ObjectManager(null, new StreamingContext(StreamingContextStates.Persistence));
	ObjectManager readOnlyStoreStructureDescriptorIDMapper = new ObjectManager(null, new StreamingContext(StreamingContextStates.Persistence));
}
