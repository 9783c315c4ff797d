/*
 * Carries one persisted object through a write or a read of its record on an IStoreObjectStream.
 * Save takes the structure id from the object's PersistentTypeAttribute and writes either the id
 * of an already registered descriptor or the full descriptor. It then writes the object's fields
 * for Fixed and Variable layouts, or the object's own bytes for VariableNonDescribed. Load mirrors
 * this: it reads or rebuilds the descriptor according to the record type given to the constructor,
 * creates or reuses the instance, reads fields through ObjectStoreHelper, then runs the completion
 * and reference hooks. Structure and Descriptor are set during these calls and are read by
 * ObjectStoreHelper while fields are processed.
 */
using System.Collections;
using Dalriza.Model.Persistence;
using Dalriza.Model.Persistence.Impl;
public class ObjectRecord {
    private StructureDescriptorId structure;
    private ObjectId typeInfo;
    private object instance;
    /// <summary>
    /// Only the constructor that takes an existing instance sets this. Load then fills that
    /// instance instead of asking the stream to create one.
    /// </summary>
    private bool loadIntoExisting = false;
    /// <summary>
    /// Read only by ExistingDescriptorOnLoad. The save-side constructor leaves it at its default
    /// value.
    /// </summary>
    private StoreRecordType recordType;
    private StoreStructure descriptor;
    /// <summary>
    /// Save-side constructor. It pairs the object with the instance id that is written when the
    /// field type is nullable.
    /// </summary>
    public ObjectRecord(ObjectId objectId, object value) {
        this.typeInfo = objectId;
        this.instance = value;
    }
    public ObjectRecord(StoreRecordType recordType) {
        this.instance = null;
        this.recordType = recordType;
        this.loadIntoExisting = false;
    }
    public ObjectRecord(object value, StoreRecordType recordType) {
        this.instance = value;
        this.recordType = recordType;
        this.loadIntoExisting = true;
    }
    public virtual void Save(IStoreObjectStream store, StoreFieldType information) {
        if (this.Instance == null) {
            store.GenerateException(new StoreFormatException(StringTable.a("")), false);
        }
        // Sets Structure from the attribute before GetStoreStructureDescriptorId receives this
        // record.
        InitializeStoreStructureId(this.Instance, store);
        bool isRegistered;
        StructureId descId = store.GetStoreStructureDescriptorId(this, out isRegistered);
        // A descriptor the stream already has is written as its id alone, under NewInstance.
        // Otherwise the full descriptor is built, written under NewInstanceWithDescriptor and
        // registered with the stream.
        if (isRegistered) {
            store.WriteRecordType(StoreRecordType.NewInstance);
            store.WriteStoreStructureDescriptorId(descId);
            this.Descriptor = store.GetRegisteredStoreStructureDescriptor(descId, false);
            if (this.Descriptor == null) {
                store.GenerateException(new StoreFormatException(StringTable.a("")), false);
            }
        } else {
            store.WriteRecordType(StoreRecordType.NewInstanceWithDescriptor);
            StoreStructure descriptor = CreateStoreStructureDescriptor(descId, store);
            store.WriteStoreStructureDescriptor(this, descriptor);
            this.Descriptor = descriptor;
            store.RegisterStoreStructureDescriptor(descriptor, false);
        }
        // Load reads the instance id under the same nullable test, so writer and reader must use
        // the same StoreFieldType.
        if (information.IsNullable) {
            store.WriteStoreStructureInstanceId(this.TypeInfo);
        }
        if (this.Descriptor.Layout == StoreStructureLayout.Fixed || this.Descriptor.Layout == StoreStructureLayout.Variable) {
            // Writes the field count and then each FieldData. BuildObjectData chooses which fields
            // go in, based on the layout.
            StoredObject storedObject = ObjectStoreHelper.BuildObjectData(this, this.Instance);
            FieldData[] fieldData = storedObject.Fields;
            this.Descriptor.WriteNumFields(fieldData.Length, store);
            FieldData[] array = fieldData;
            for (int i = 0; i < array.Length; i++) {
                FieldData fi = array[i];
                store.SaveFieldData(this, fi);
            }
        } else {
            // VariableNonDescribed objects supply their own bytes through ICustomSaveable. An
            // object without it is reported, and an empty byte array is still written where Load
            // expects its binary block.
            if (this.Descriptor.Layout == StoreStructureLayout.VariableNonDescribed) {
                ICustomSaveable saveable = this.Instance as ICustomSaveable;
                if (saveable != null) {
                    byte[] data = saveable.CustomSave();
                    ((IStoreStream)store).Write(data);
                } else {
                    store.GenerateException(new StoreFormatException(string.Format(StringTable.a(""), this.Instance.GetType().Name)), true);
                    byte[] data = new byte[0];
                    ((IStoreStream)store).Write(data);
                }
            } else {
                // Any other layout is reported as a format error.
                store.GenerateException(new StoreFormatException(StringTable.a("")), false);
            }
        }
    }
    /// <summary>
    /// The descriptor is read first because it sets Structure, which object creation needs, and the
    /// layout, which decides how the body is read.
    /// </summary>
    public virtual object Load(IStoreObjectStream control, StoreFieldType information) {
        ReadDescriptor(control);
        if (this.loadIntoExisting) {
            // The existing instance is kept. Only the instance id is read, and only for a nullable
            // field type.
            if (information.IsNullable) {
                this.TypeInfo = control.ReadStoreStructureInstanceId();
            }
        } else {
            // Uses the Structure set by ReadDescriptor. A null result is reported, and Load
            // returns null without reading the body.
            this.instance = control.CreateLoadingObject(this.Structure);
            if (this.instance == null) {
                control.GenerateException(new StoreFormatException(string.Format(StringTable.a(""), this.Structure.Id.ToString(), this.Descriptor.Layout)), false);
                return null;
            }
            if (information.IsNullable) {
                this.TypeInfo = control.ReadStoreStructureInstanceId();
            }
        }
        // The object is registered under its id before any of its fields are read.
        if (information.IsNullable) {
            control.RegisterObject(this.TypeInfo, this.Instance);
        }
        if (this.Descriptor.Layout == StoreStructureLayout.VariableNonDescribed) {
            byte[] data = control.Binary();
            ICustomLoadable loadable = this.Instance as ICustomLoadable;
            if (loadable != null) {
                loadable.CustomLoad(data);
            } else {
                // Without ICustomLoadable, the raw bytes replace the instance and become the
                // result.
                this.Instance = data;
            }
        } else {
            int numFields = this.Descriptor.ReadNumFields(control);
            // Records the names of fields present in the stream, so CheckMissingFields can treat
            // every other mapped member as missing.
            Hashtable initializedFields = new Hashtable(numFields);
            // Shared across the loop: SaveField stores the type's field map here on its first call
            // and reuses it for the remaining fields.
            object info = null;
            for (int i = 0; i < numFields; i++) {
                StoreField field = this.Descriptor.GetNextField(i, control);
                initializedFields[field.Name] = field.Name;
                ObjectStoreHelper.SaveField(this.Instance, field, this, control, ref info);
            }
            ObjectStoreHelper.CheckMissingFields(this.Instance, initializedFields, control);
        }
        if (this.Instance is ILoadCompletion) {
            ((ILoadCompletion)this.Instance).OnLoadCompleted();
        }
        // An IObjectReference returns its GetRealObject result instead of itself. The earlier
        // RegisterObject call used the instance itself.
        if (this.Instance is IObjectReference) {
            return ((IObjectReference)this.Instance).GetRealObject();
        }
        return this.Instance;
    }
    /// <summary>
    /// When no attribute is found, the error is reported and Structure is left unchanged.
    /// </summary>
    protected virtual void InitializeStoreStructureId(object value, IStoreObjectStream store) {
        PersistentTypeAttribute attr = ObjectStoreHelper.FindStructureAttribute(value);
        if (attr != null) {
            this.Structure = attr.DescriptorId;
        } else {
            store.GenerateException(new StoreFormatException(string.Format(StringTable.a(""), value.GetType().Name)), false);
        }
    }
    /// <summary>
    /// A record created as NewInstance names a registered descriptor by id. Any other record type
    /// carries the full descriptor, which is loaded here and then registered.
    /// </summary>
    protected virtual void ReadDescriptor(IStoreObjectStream store) {
        if (ExistingDescriptorOnLoad) {
            StructureId id = store.ReadStoreStructureDescriptorId();
            this.Descriptor = store.GetRegisteredStoreStructureDescriptor(id, true);
            if (this.Descriptor == null) {
                store.GenerateException(new StoreFormatException(string.Format(StringTable.a(""), id.Id)), false);
            }
        } else {
            this.Descriptor = new StoreStructure();
            this.Descriptor.Load(store);
            store.RegisterStoreStructureDescriptor(this.Descriptor, true);
        }
        // On load, Structure comes from the descriptor, whichever branch supplied it.
        this.Structure = this.Descriptor.Id;
    }
    /// <summary>
    /// Builds a descriptor from the current Structure and the id the stream assigned, and lets
    /// Initialize inspect the instance.
    /// </summary>
    protected virtual StoreStructure CreateStoreStructureDescriptor(StructureId id, IStoreObjectStream context) {
        StoreStructure descriptor = new StoreStructure(this.Structure, id);
        descriptor.Initialize(this.Instance, context);
        return descriptor;
    }
    public StructureDescriptorId Structure {
        get {
            return this.structure;
        }
        set {
            this.structure = value;
        }
    }
    public ObjectId TypeInfo {
        get {
            return this.typeInfo;
        }
        set {
            this.typeInfo = value;
        }
    }
    public object Instance {
        get {
            return this.instance;
        }
        set {
            this.instance = value;
        }
    }
    public StoreStructure Descriptor {
        get {
            return this.descriptor;
        }
        set {
            this.descriptor = value;
        }
    }
    /// <summary>
    /// Only NewInstance means the descriptor was written by id rather than in full.
    /// </summary>
    protected virtual bool ExistingDescriptorOnLoad {
        get {
            return this.recordType == StoreRecordType.NewInstance;
        }
    }
}
