/*
 * An ArrayList that accepts only ElementUI through Add and Insert and throws ArgumentException
 * otherwise. It also gives typed access by index and a typed enumerator.
 * ElementUI.AddLifelinedElements fills one of these, and other ArrayList members are not
 * overridden.
 */
using System.Collections;
using System;
using System.Reflection;

[DefaultMember("Item")]
public class ElementUIList : ArrayList
{
	#region Constructor

	public ElementUIList(int capacity) : base (capacity)
	{
	}

	#endregion

	#region Extension Methods

	public override int Add(object value)
	{
		ElementUI uiElement = value as ElementUI;

		if (uiElement == null)
		{
			throw new ArgumentException("Non-UI Element '" +
				value.GetType().Name +
				"' cannot be added to this collection.");
		}

		return base.Add (value);
	}

	public override void Insert(int index, object value)
	{
		if (!(value is ElementUI))
			throw new ArgumentException(StringDecoder.DecodeString("\u0019;4}.z34)?(.z;z") +
				value.GetType().Name +
				"' cannot be added to this collection.");

		base.Insert (index, value);
	}

	#endregion

	#region Properties

	public ElementUI GetElementUIAt(int index)
	{
		return (ElementUI) base[index];
	}

	public void SetElementUIAt(int index, ElementUI value)
	{
		base[index] = value;
	}

	#endregion

	#region Enumeration

	public ElementUIListEnumerator GetElementUIEnumerator()
	{
		return new ElementUIListEnumerator(this);
	}

	/// <summary>
	/// Starts at index -1, so reading Current before the first MoveNext asks ArrayList for index
	/// -1, which it rejects. Changes to the list during enumeration are not detected.
	/// </summary>
	public class ElementUIListEnumerator : System.Collections.IEnumerator
	{
		#region Constructor

		internal ElementUIListEnumerator(ElementUIList collection)
		{
			mCollection = collection;
		}

		#endregion

		#region Enumerator Support

		/// <summary>
		/// With 2 items, MoveNext returns true for indexes 0 and 1 and then false. The index stays
		/// at 1, so Current still gives the last item.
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

		public ElementUI CurrentElementUI
		{
			get
			{
				return mCollection.GetElementUIAt(mIndex);
			}
		}

		#endregion

		#region Declarations

		object IEnumerator.Current
		{
			get
			{
				return mCollection.GetElementUIAt(mIndex);
			}
		}

		private int mIndex = -1;
		private ElementUIList mCollection;

		#endregion
	}

	#endregion
}
