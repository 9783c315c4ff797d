using System;

namespace Dalriza
{
	[Serializable]
	public class StrictArrayList : System.Collections.ArrayList
	{
		private Type mElementType;

		/// <summary>Construct the object, setting it to a default enumeration state.</summary>
		public StrictArrayList(System.Type txElementType)
		{
			this.mElementType = txElementType;
		}

		/// <summary>Construct the object, setting it to a default state and populating it with the
		/// contents of the input array.</summary>
		public StrictArrayList(System.Type txElementType, System.Collections.ICollection rcCollection)
		{
			this.mElementType = txElementType;

			foreach (object fElement in rcCollection)
			{
				this.Add(fElement);
			}
		}

		/// <summary>Construct the object, setting it to a default state and populating it with the
		/// a given size.</summary>
		public StrictArrayList(System.Type txElementType, int fnSize)
			: base(fnSize)
		{
			this.mElementType = txElementType;
		}

		private bool mCheckUniqueElements = false;

		public bool IsUniqueElements
		{
			get { return mCheckUniqueElements; }
			set { mCheckUniqueElements = value; }
		}

		public System.Type ElementType
		{
			get { return mElementType; }
			set { mElementType = value; }
		}

		/// <summary>Adds an element of the element type; with unique elements, one already held is not added again
		/// (its index is returned).</summary>
		public override int Add(object value)
		{
			CheckElementType(value);
			if (mCheckUniqueElements && this.Contains(value))
				return this.IndexOf(value);
			return base.Add(value);
		}

		/// <summary>Inserts an element of the element type; with unique elements, one already held is not inserted
		/// again.</summary>
		public override void Insert(int index, object value)
		{
			CheckElementType(value);
			if (mCheckUniqueElements && this.Contains(value))
				return;
			base.Insert(index, value);
		}

		private void CheckElementType(object value)
		{
			if (value != null && mElementType != null && !mElementType.IsInstanceOfType(value))
				throw new ArgumentException(value.GetType().FullName, "value");
		}
	}
}
