/*
 * Adapts an IList member to the store by writing it as an object array and rebuilding a list from
 * such an array on load. SetRealObject holds the list that GetFieldData later copies out, while
 * LoadFieldData works on its own and fills the existing list, a new instance of the requested list
 * type, or an ArrayList. Both directions accept only the Null field type with the extension flag
 * set, which is the type GetStoreFieldType reports.
 */
using System;
using System.Collections;
public class ListFieldSerializer : IStoreFieldReader, IFieldDataLoader {
    private IList list;
    public ListFieldSerializer() {
    }
    /// <summary>
    /// Accepts an IList or null. Any other value raises StoreFormatException, and the list held
    /// from an earlier call stays in place.
    /// </summary>
    public virtual void SetRealObject(object value) {
        if (value is IList) {
            this.list = (IList)value;
            return;
        }
        if (value == null) {
            this.list = null;
            return;
        }
        throw new StoreFormatException(StringTable.a(""));
    }
    public virtual StoreFieldType GetStoreFieldType() {
        StoreFieldType storeFieldType = StoreFieldType.Null;
        // GetFieldData and LoadFieldData accept only Null with this flag set.
        storeFieldType.HasExtension = true;
        return storeFieldType;
    }
    public virtual object GetFieldData(string name, int index, StoreFieldType fieldType) {
        if (fieldType.HasExtension && fieldType.TypeWithoutExtension == StoreFieldType.Null) {
            if (this.list == null) {
                return null;
            }
            // Copies into a fresh array, so the result keeps its length if the list changes later.
            // A list of 3 items yields an object[3].
            object[] array = new object[this.list.Count];
            this.list.CopyTo(array, 0);
            return array;
        }
        throw new StoreFormatException(StringTable.a(""));
    }
    object IFieldDataLoader.LoadFieldData(object data, string name, int index, StoreFieldType fieldType, object existing, Type type, bool inPlace) {
        IList list = null;
        if (inPlace) {
            list = (IList)existing;
        } else if (typeof(IList).IsAssignableFrom(type)) {
            list = Activator.CreateInstance(type, true) as IList;
        } else {
            list = new ArrayList();
        }
        // Clearing matters for in-place loads: items already in the existing list would otherwise
        // stay ahead of the loaded ones.
        list.Clear();
        if (fieldType.HasExtension && fieldType.TypeWithoutExtension == StoreFieldType.Null) {
            object[] array = (object[])data;
            for (int i = 0; i < array.Length; i++) {
                object item = array[i];
                list.Add(item);
            }
        } else {
            throw new StoreFormatException(StringTable.a(""));
        }
        return list;
    }
}
