// Stand-in for the control suite's Windows Forms base library (Infragistics.Win): key/action
// mappings. A mapping ties a key and the modifier keys and control states it needs or refuses
// to an action; the collection answers whether a key is mapped in a state and which actions.
using System;
using System.Collections;
using System.Windows.Forms;

namespace Infragistics.Win
{
	public abstract partial class KeyActionMappingBase
	{
		private Keys keyCode;
		private Enum actionCode;
		private Enum stateDisallowed;
		private Enum stateRequired;
		private SpecialKeys specialKeysDisallowed;
		private SpecialKeys specialKeysRequired;

		protected KeyActionMappingBase(Keys keyCode, Enum actionCode, Enum stateDisallowed, Enum stateRequired, SpecialKeys specialKeysDisallowed, SpecialKeys specialKeysRequired)
		{
			this.keyCode = keyCode;
			this.actionCode = actionCode;
			this.stateDisallowed = stateDisallowed;
			this.stateRequired = stateRequired;
			this.specialKeysDisallowed = specialKeysDisallowed;
			this.specialKeysRequired = specialKeysRequired;
		}

		public Keys KeyCode { get { return this.keyCode; } set { this.keyCode = value; } }
		public Enum ActionCode { get { return this.actionCode; } set { this.actionCode = value; } }
		public Enum StateDisallowed { get { return this.stateDisallowed; } set { this.stateDisallowed = value; } }
		public Enum StateRequired { get { return this.stateRequired; } set { this.stateRequired = value; } }
		public SpecialKeys SpecialKeysDisallowed { get { return this.specialKeysDisallowed; } set { this.specialKeysDisallowed = value; } }
		public SpecialKeys SpecialKeysRequired { get { return this.specialKeysRequired; } set { this.specialKeysRequired = value; } }

		/// <summary>True when the key with these modifiers, in this state, triggers the mapping.</summary>
		public bool Matches(Keys keyData, long currentState)
		{
			if ((keyData & Keys.KeyCode) != this.keyCode)
				return false;
			SpecialKeys special = SpecialKeys.None;
			if ((keyData & Keys.Shift) != 0) special |= SpecialKeys.Shift;
			if ((keyData & Keys.Control) != 0) special |= SpecialKeys.Ctrl;
			if ((keyData & Keys.Alt) != 0) special |= SpecialKeys.Alt;
			if ((special & this.specialKeysDisallowed) != 0)
				return false;
			if ((special & this.specialKeysRequired) != this.specialKeysRequired)
				return false;
			long disallowed = this.stateDisallowed == null ? 0 : Convert.ToInt64(this.stateDisallowed);
			long required = this.stateRequired == null ? 0 : Convert.ToInt64(this.stateRequired);
			return (currentState & disallowed) == 0 && (currentState & required) == required;
		}
	}

	public abstract partial class KeyActionMappingsBase : IEnumerable
	{
		private readonly ArrayList mappings;

		protected KeyActionMappingsBase(int initialCapacity)
		{
			this.mappings = new ArrayList(initialCapacity);
		}

		protected KeyActionMappingsBase() : this(10) { }

		public int Count { get { return this.mappings.Count; } }

		public KeyActionMappingBase this[int index] { get { return (KeyActionMappingBase)this.mappings[index]; } }

		public int Add(KeyActionMappingBase mapping) { return this.mappings.Add(mapping); }

		public void Remove(int index) { this.mappings.RemoveAt(index); }

		public void Remove(KeyActionMappingBase mapping) { this.mappings.Remove(mapping); }

		public void Clear() { this.mappings.Clear(); }

		/// <summary>True when some mapping takes the key in the state.</summary>
		public bool IsKeyMapped(Keys keyData, long currentState)
		{
			foreach (KeyActionMappingBase mapping in this.mappings)
			{
				if (mapping.Matches(keyData, currentState))
					return true;
			}
			return false;
		}

		public IEnumerator GetEnumerator() { return this.mappings.GetEnumerator(); }
	}
}
