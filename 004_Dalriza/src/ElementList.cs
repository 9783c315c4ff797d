/*
 * An ArrayList that accepts only ElementData through Add and Insert and throws ArgumentException
 * for anything else. It also gives typed access by index and a typed enumerator. Other ArrayList
 * members are not overridden; SetElementAt is typed only through its parameter.
 */
using System.Collections;
using System;
using System.Reflection;

[DefaultMember("Item")]
public class ElementList : ArrayList
{
	#region Constructor

	public ElementList(int capacity) : base (capacity)
	{
	}

	#endregion

	#region Extension Methods

	public override int Add(object value)
	{
		ElementData uiElement = value as ElementData;

		if (uiElement == null)
			throw new ArgumentException("Non-UI Element '" +
				value.GetType().Name + "' cannot be added to this collection.");

		return base.Add (value);
	}

	public override void Insert(int index, object value)
	{
		if (!(value is ElementData))
			throw new ArgumentException(StringDecoder.DecodeString("\u0019;4}.z34)?(.z;z") +
				value.GetType().Name +
				"' cannot be added to this collection.");

		base.Insert (index, value);
	}

	#endregion

	#region Properties

	public ElementData GetElementAt(int index)
	{
		return (ElementData) base[index];
	}

	public void SetElementAt(int index, ElementData value)
	{
		base[index] = value;
	}

	#endregion

	#region Enumeration

	public ElementListEnumerator GetElementEnumerator()
	{
		return new ElementListEnumerator(this);
	}

	/// <summary>
	/// Starts before the first item at index -1. Reading Current before the first MoveNext asks
	/// ArrayList for index -1, which it rejects. The enumerator does not notice changes made to the
	/// list.
	/// </summary>
	public class ElementListEnumerator : System.Collections.IEnumerator
	{
		#region Constructor

		internal ElementListEnumerator(ElementList collection)
		{
			mCollection = collection;
		}

		#endregion

		#region Enumerator Support

		/// <summary>
		/// With 3 items, MoveNext returns true three times (indexes 0, 1 and 2) and then false. The
		/// index stays at 2, so Current still returns the last item.
		/// </summary>
		public bool MoveNext()
		{
			if (mIndex < mCollection.Count - 1)
			{
				mIndex++;
				return true;
			}

			return false;
		}

		public void Reset()
		{
			mIndex = -1;
		}

		public ElementData CurrentElement
		{
			get
			{
				return mCollection.GetElementAt(mIndex);
			}
		}

		#endregion

		#region Declarations

		object IEnumerator.Current
		{
			get
			{
				return mCollection.GetElementAt(mIndex);
			}
		}

		private int mIndex = -1;
		private ElementList mCollection;

		#endregion
	}

	#endregion
}
