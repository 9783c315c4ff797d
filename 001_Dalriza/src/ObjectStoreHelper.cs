/*
 * Maps persisted objects to and from field data by reflection over members marked with
 * FieldAttribute. GetFieldMap builds, for each type, a table from stored field name to
 * FieldDescriptor, walking the type and its base types. BuildObjectData, SaveField,
 * CheckMissingFields and GetSortedFieldNames all work from that table. On save, the layout chooses
 * between the descriptor's own field list and every mapped member. On load, each stream field is
 * matched by name, unmatched ones go to IMissingFieldHandler, and mapped members never seen are
 * checked afterwards. Attribute lookups, field maps and sorted name lists live in static caches
 * that are created on first use and dropped together by ClearCaches.
 */
using System;
using System.Collections;
using System.Reflection;
using Dalriza.Model.Persistence;

public class ObjectStoreHelper {
    /// <summary>
    /// Keyed by Type. A null value records that a type has no usable attribute, so the type is not
    /// scanned again.
    /// </summary>
    private static Hashtable attributeCache = null;
    private static Hashtable sortedFieldNamesCache = null;
    private static Hashtable fieldMapCache = null;
    public ObjectStoreHelper() {
    }
    /// <summary>
    /// The tables are recreated on next use, so later lookups repeat the reflection work.
    /// </summary>
    public static void ClearCaches() {
        attributeCache = null;
        sortedFieldNamesCache = null;
        fieldMapCache = null;
    }
    /// <summary>
    /// Requires control.Descriptor to be set, which ObjectRecord.Save does before calling here.
    /// </summary>
    public static StoredObject BuildObjectData(ObjectRecord control, object value) {
        StoredObject storedObject = new StoredObject(control.Descriptor);
        bool performSave = true;
        IObjectDataPersister persister = value as IObjectDataPersister;
        if (persister != null) {
            // Returning false from PreSaveObjectData skips automatic field collection.
            // PostSaveObjectData runs whether or not the fields were collected.
            performSave = persister.PreSaveObjectData(storedObject);
        }
        if (performSave) {
            // Fixed layout saves only the fields listed in the descriptor, skipping any the type
            // does not map. Variable layout saves every mapped member.
            if (control.Descriptor.Layout == StoreStructureLayout.Fixed) {
                // Receives the field map on the first AddFieldData call, so the table is looked up
                // once per object.
                object obj = null;
                StoreField[] fields = (StoreField[])control.Descriptor.Fields.ToArray(typeof(StoreField));
                for (int i = 0; i < fields.Length; i++) {
                    StoreField field = fields[i];
                    AddFieldData(value, field, storedObject, ref obj);
                }
            } else if (control.Descriptor.Layout == StoreStructureLayout.Variable) {
                AddAllFieldData(value, storedObject);
            }
        }
        if (persister != null) {
            persister.PostSaveObjectData(storedObject);
        }
        return storedObject;
    }
    /// <summary>
    /// Reads one stream field into the object. With automatic binding, a mapped member is set
    /// through its FieldDescriptor. A stream field with no matching member is still read from the
    /// stream and then offered to IMissingFieldHandler. When the object declines binding, it
    /// receives the loaded value itself.
    /// </summary>
    public static void SaveField(object value, StoreField field, ObjectRecord control, IStoreObjectStream store, ref object customInfo) {
        bool performAutoBind = true;
        IObjectDataBinder binder = value as IObjectDataBinder;
        if (binder != null) {
            performAutoBind = binder.PerformAutomaticBinding(control.Structure, field.Name, field.DataType);
        }
        if (performAutoBind) {
            // customInfo carries the field map between calls for the same object. Casting null
            // gives null, and the lookup below fills it in.
            Hashtable fields = (Hashtable)customInfo;
            if (customInfo == null) {
                fields = GetFieldMap(value.GetType());
                customInfo = fields;
            }
            FieldDescriptor fieldInfo = (FieldDescriptor)fields[field.Name];
            if (fieldInfo != null) {
                fieldInfo.SetObjectData(value, field, store);
            } else {
                object fieldValue = LoadFieldValue(field, store, null);
                IMissingFieldHandler handler = value as IMissingFieldHandler;
                if (handler != null) {
                    handler.SetExtraFieldData(field.Name, field.DataType, fieldValue);
                }
            }
        } else {
            // value is an IObjectDataBinder here, because performAutoBind becomes false only when
            // that cast succeeded.
            IObjectDataBinder inPlaceObj = (IObjectDataBinder)value;
            bool bPerformInPlaceLoad = false;
            object outValue = null;
            IInPlaceLoader loader = inPlaceObj as IInPlaceLoader;
            if (loader != null) {
                // IInPlaceLoader may return an existing object for LoadFieldValue to fill instead
                // of creating one. The flag is passed on, so the binder knows which of the two
                // happened.
                bPerformInPlaceLoad = loader.PerformInPlaceLoad(field.Name, field.DataType, out outValue);
            }
            object fieldValue = null;
            if (bPerformInPlaceLoad) {
                fieldValue = LoadFieldValue(field, store, outValue);
            } else {
                fieldValue = LoadFieldValue(field, store, null);
            }
            inPlaceObj.SetObjectData(control.Structure, field.Name, field.DataType, fieldValue, bPerformInPlaceLoad);
        }
    }
    /// <summary>
    /// Every mapped member whose stored name was not read counts as missing. A handler decides for
    /// each such field, and a false result is reported. Without a handler, only members lacking
    /// OptionalAttribute are reported.
    /// </summary>
    public static void CheckMissingFields(object value, Hashtable initializedFields, IStoreObjectStream store) {
        Hashtable hashtable = GetFieldMap(value.GetType());
        IMissingFieldHandler handler = value as IMissingFieldHandler;
        foreach (FieldDescriptor info in hashtable.Values) {
            if (!initializedFields.ContainsKey(info.Field.Name)) {
                if (handler != null) {
                    bool result = handler.InitializeMissingField(info.Field.Name, info.Field.DataType, info.IsOptional);
                    if (!result) {
                        store.GenerateException(new StoreFormatException(string.Format(StringTable.a(""), info.Field.Name, value.GetType().Name)), false);
                    }
                } else if (!info.IsOptional) {
                    store.GenerateException(new StoreFormatException(string.Format(StringTable.a(""), info.Field.Name, value.GetType().Name)), false);
                }
            }
        }
    }
    /// <summary>
    /// The checks run in this order and the first match wins. Fixed-size values and unknown binary
    /// are read directly; nullable values load as objects, filling value in place when one is
    /// given; structs load as objects. Any other kind reads nothing and returns null.
    /// </summary>
    public static object LoadFieldValue(StoreField information, IStoreObjectStream store, object value) {
        if (information.FieldType.IsFixedSize) {
            return information.FieldType.ReadObject(store);
        }
        if (information.FieldType.IsUnknown) {
            return information.FieldType.ReadBinary(store);
        }
        if (information.FieldType.IsNullable) {
            if (value != null) {
                store.LoadExistingObject(value);
                return value;
            }
            return store.LoadObject();
        }
        if (information.FieldType.IsStruct) {
            return store.LoadObject();
        }
        return null;
    }
    public static PersistentTypeAttribute FindStructureAttribute(object value) {
        if (attributeCache == null) {
            attributeCache = new Hashtable();
        }
        PersistentTypeAttribute retVal = null;
        // Walks from the runtime type toward its bases and stops at the first type holding a
        // non-framework attribute. Each type visited is cached, null results included. For
        // example, a Derived class without the attribute over a marked Base caches null for
        // Derived and returns Base's attribute.
        for (Type t = value.GetType(); retVal == null && t != null; t = t.BaseType) {
            bool found = attributeCache.ContainsKey(t);
            if (found) {
                retVal = (PersistentTypeAttribute)attributeCache[t];
            } else {
                object[] attributes = t.GetCustomAttributes(typeof(PersistentTypeAttribute), false);
                for (int i = 0; i < attributes.Length; i++) {
                    PersistentTypeAttribute current = (PersistentTypeAttribute)attributes[i];
                    // Attributes flagged as framework types are skipped, so a type carrying only
                    // those counts as having none.
                    if (!current.IsFrameworkType) {
                        retVal = current;
                        break;
                    }
                }
                attributeCache[t] = retVal;
            }
        }
        return retVal;
    }
    /// <summary>
    /// Looks only at attributes declared directly on the type and keeps the required ones. The
    /// result is not cached, and the list is empty when none match.
    /// </summary>
    public static ArrayList GetStructureAttributes(Type value) {
        object[] attributes = value.GetCustomAttributes(typeof(PersistentTypeAttribute), false);
        ArrayList retVal = new ArrayList(attributes.Length);
        for (int i = 0; i < attributes.Length; i++) {
            PersistentTypeAttribute current = (PersistentTypeAttribute)attributes[i];
            if (current.IsRequired) {
                retVal.Add(current);
            }
        }
        return retVal;
    }
    /// <summary>
    /// Built once per runtime type from the field map and sorted with ArrayList.Sort, which needs
    /// StoreField to be comparable. The cached list itself is returned to every caller.
    /// </summary>
    public static ArrayList GetSortedFieldNames(object value) {
        if (sortedFieldNamesCache == null) {
            sortedFieldNamesCache = new Hashtable();
        }
        Type type = value.GetType();
        ArrayList retVal = (ArrayList)sortedFieldNamesCache[type];
        if (retVal == null) {
            retVal = new ArrayList();
            Hashtable fields = GetFieldMap(type);
            IEnumerator enumerator = fields.Values.GetEnumerator();
            while (enumerator.MoveNext()) {
                retVal.Add(((FieldDescriptor)enumerator.Current).Field);
            }
            retVal.Sort();
            sortedFieldNamesCache[type] = retVal;
        }
        return retVal;
    }
    /// <summary>
    /// Members named in the descriptor but missing from this type's map are skipped without error.
    /// </summary>
    protected static void AddFieldData(object value, StoreField field, StoredObject unitInfo, ref object customInfo) {
        Hashtable fields = (Hashtable)customInfo;
        if (customInfo == null) {
            fields = GetFieldMap(value.GetType());
            customInfo = fields;
        }
        FieldDescriptor fieldInfo = (FieldDescriptor)fields[field.Name];
        if (fieldInfo == null) {
            return;
        }
        unitInfo.AddFieldData(field, fieldInfo.GetObjectData(value));
    }
    protected static void AddAllFieldData(object value, StoredObject unitInfo) {
        Hashtable hashtable = GetFieldMap(value.GetType());
        foreach (FieldDescriptor info in hashtable.Values) {
            unitInfo.AddFieldData(info.Field, info.GetObjectData(value));
        }
    }
    /// <summary>
    /// Inherited attributes count. When there are several, only the first returned is used.
    /// </summary>
    protected static FieldAttribute GetFieldAttribute(MemberInfo member) {
        Attribute[] attr = Attribute.GetCustomAttributes(member, typeof(FieldAttribute), true);
        if (attr.Length > 0) {
            return (FieldAttribute)attr[0];
        }
        return null;
    }
    protected static ItemTypeAttribute GetTypeAttribute(MemberInfo member) {
        Attribute[] attr = Attribute.GetCustomAttributes(member, typeof(ItemTypeAttribute), true);
        if (attr.Length > 0) {
            return (ItemTypeAttribute)attr[0];
        }
        return null;
    }
    protected static OptionalAttribute GetOptionalAttribute(MemberInfo member) {
        Attribute[] attr = Attribute.GetCustomAttributes(member, typeof(OptionalAttribute), true);
        if (attr.Length > 0) {
            return (OptionalAttribute)attr[0];
        }
        return null;
    }
    /// <summary>
    /// Collects fields and properties, public or not, declared on the type and on each base type,
    /// keyed by the Name in their FieldAttribute. A name used twice anywhere in the chain raises
    /// StoreFormatException, for example a base field and a derived property both named Id. The
    /// exception comes before the map is cached, so a failing type is scanned again on every call.
    /// </summary>
    protected static Hashtable GetFieldMap(Type type) {
        if (fieldMapCache == null) {
            fieldMapCache = new Hashtable();
        }
        Hashtable retVal = (Hashtable)fieldMapCache[type];
        if (retVal == null) {
            retVal = new Hashtable();
            Type typeIter = type;
            while (typeIter != null) {
                FieldInfo[] fieldInfos = typeIter.GetFields(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
                FieldInfo[] array = fieldInfos;
                for (int i = 0; i < array.Length; i++) {
                    FieldInfo fieldInfo = array[i];
                    FieldAttribute classPersistedMemberInformation = GetFieldAttribute(fieldInfo);
                    if (classPersistedMemberInformation != null) {
                        StoreField prop = new StoreField(classPersistedMemberInformation.Name);
                        prop.SetType(fieldInfo.FieldType, classPersistedMemberInformation.Index);
                        ItemTypeAttribute customRoutingInfo = GetTypeAttribute(fieldInfo);
                        // An ItemTypeAttribute naming an IStoreFieldReader replaces the stored
                        // type with the type that reader reports. ListFieldSerializer, for
                        // instance, turns a list member into Null with the extension flag.
                        if (customRoutingInfo != null && typeof(IStoreFieldReader).IsAssignableFrom(customRoutingInfo.ItemType)) {
                            IStoreFieldReader freeform = (IStoreFieldReader)Activator.CreateInstance(customRoutingInfo.ItemType, true);
                            prop.ChangeType(freeform.GetStoreFieldType());
                        }
                        // The item type is kept even when it does not implement IStoreFieldReader.
                        Type routedType = ((customRoutingInfo == null) ? null : customRoutingInfo.ItemType);
                        OptionalAttribute customValidationInfo = GetOptionalAttribute(fieldInfo);
                        FieldDescriptor infInt = new FieldDescriptor(prop, fieldInfo, routedType, customValidationInfo != null, classPersistedMemberInformation.Index);
                        if (retVal.ContainsKey(prop.Name)) {
                            throw new StoreFormatException(string.Format(StringTable.a(""), prop.Name, type.Name));
                        }
                        retVal[prop.Name] = infInt;
                    }
                }
                // Properties go through the same steps as fields and share one table, so a field
                // and a property can collide on a name.
                PropertyInfo[] properties = typeIter.GetProperties(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
                PropertyInfo[] array2 = properties;
                for (int i = 0; i < array2.Length; i++) {
                    PropertyInfo propertyInfo = array2[i];
                    FieldAttribute classPersistedMemberInformation = GetFieldAttribute(propertyInfo);
                    if (classPersistedMemberInformation != null) {
                        StoreField prop = new StoreField(classPersistedMemberInformation.Name);
                        prop.SetType(propertyInfo.PropertyType, classPersistedMemberInformation.Index);
                        ItemTypeAttribute customRoutingInfo = GetTypeAttribute(propertyInfo);
                        if (customRoutingInfo != null && typeof(IStoreFieldReader).IsAssignableFrom(customRoutingInfo.ItemType)) {
                            IStoreFieldReader freeform = (IStoreFieldReader)Activator.CreateInstance(customRoutingInfo.ItemType, true);
                            prop.ChangeType(freeform.GetStoreFieldType());
                        }
                        Type routedType = ((customRoutingInfo == null) ? null : customRoutingInfo.ItemType);
                        OptionalAttribute customValidationInfo = GetOptionalAttribute(propertyInfo);
                        FieldDescriptor infInt = new FieldDescriptor(prop, propertyInfo, routedType, customValidationInfo != null, classPersistedMemberInformation.Index);
                        if (retVal.ContainsKey(prop.Name)) {
                            throw new StoreFormatException(string.Format(StringTable.a(""), prop.Name, type.Name));
                        }
                        retVal[prop.Name] = infInt;
                    }
                }
                // Continues until BaseType is null, so every base type, including System.Object,
                // is scanned.
                typeIter = typeIter.BaseType;
            }
            fieldMapCache[type] = retVal;
        }
        return retVal;
    }
}
