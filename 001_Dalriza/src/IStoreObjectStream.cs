using System;
using Dalriza.Model.Persistence.Impl;

/// <summary>
/// The object side of a store stream: records, instance ids, structure descriptors and field data.
/// </summary>
public interface IStoreObjectStream : IStoreStream
{
	StoreRecordType ReadRecordType();
	void WriteRecordType(StoreRecordType recordType);
	ObjectId GetStoreStructureInstanceId(object obj, out bool alreadyExist);
	void WriteStoreStructureReference(ObjectId objectId);
	void WriteStoreStructureNullReference();
	StructureId GetStoreStructureDescriptorId(ObjectRecord persistor, out bool alreadyExist);
	void WriteStoreStructureId(StructureDescriptorId objectId);
	void WriteStoreStructureDescriptorId(StructureId id);
	StructureId ReadStoreStructureDescriptorId();
	void RegisterStoreStructureDescriptor(StoreStructure descriptor, bool readOnly);
	StoreStructure GetRegisteredStoreStructureDescriptor(StructureId descriptorId, bool readOnly);
	void WriteStoreStructureDescriptor(ObjectRecord persistor, StoreStructure descriptor);
	void SaveFieldData(ObjectRecord persistor, FieldData fieldValues);
	StructureDescriptorId ReadStoreStructureId();
	ObjectId ReadStoreStructureInstanceId();
	void WriteStoreStructureInstanceId(ObjectId id);
	object CreateLoadingObject(StructureDescriptorId storeStructureId);
	void RegisterObject(ObjectId objectId, object obj);
	object GetRegisteredObjectInstance(ObjectId objectId);
	void GenerateException(Exception exception, bool critical);
}
