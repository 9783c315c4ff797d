// Stand-in for the control suite's formula engine (Infragistics.Win.CalcEngine): the reference
// contracts the grid's calc references implement (IUltraCalcReference, RefBase), the parsed
// form of a reference name (RefParser, RefTuple), values, formulas and the calc manager and
// participant contracts. No formula engine is here: the grid works without a calc manager (its
// CalcManager stays Nothing), so these carry names, values and parsing only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;

namespace Infragistics.Win.CalcEngine
{
	public enum ResolveReferenceType { SameBand = 0, LeftHandSide, RightHandSide }

	/// <summary>What a control asks the calc manager to do.</summary>
	public enum UltraCalcAction { Recalc = 0, AddReferenceToRecalcChain, RemoveReferenceFromRecalcChain, DirtyValue }

	public delegate void UltraCalcReferenceEventHandler(object sender, UltraCalcReferenceEventArgs e);

	/// <summary>A value a formula works with.</summary>
	[Serializable]
	public partial class UltraCalcValue
	{
		private readonly object value;

		public UltraCalcValue() { }

		public UltraCalcValue(object value) { this.value = value; }

		public object Value { get { return this.value; } }

		/// <summary>True when the value is a formula error.</summary>
		public bool IsError { get { return this.value is UltraCalcErrorValue; } }

		public override string ToString()
		{
			return this.value == null ? string.Empty : this.value.ToString();
		}
	}

	public enum UltraCalcErrorCode { Reference, Value, Div, NA, Num, Null, Name }

	[Serializable]
	public partial class UltraCalcErrorValue
	{
		private readonly UltraCalcErrorCode code;
		private readonly string message;

		public UltraCalcErrorValue(UltraCalcErrorCode code) : this(code, null) { }

		public UltraCalcErrorValue(UltraCalcErrorCode code, string message)
		{
			this.code = code;
			this.message = message;
		}

		public UltraCalcErrorCode Code { get { return this.code; } }
		public string Message { get { return this.message; } }

		public override string ToString() { return "#" + this.code.ToString().ToUpperInvariant(); }
	}

	[Serializable]
	public partial class UltraCalcException : Exception
	{
		public UltraCalcException() { }
		public UltraCalcException(string message) : base(message) { }
		public UltraCalcException(string message, Exception inner) : base(message, inner) { }
	}

	/// <summary>A formula compiled for a reference.</summary>
	public partial interface IUltraCalcFormula
	{
		string FormulaString { get; }
		bool HasSyntaxError { get; }
		string SyntaxError { get; }
	}

	public partial interface IUltraCalcReferenceCollection : IEnumerable
	{
	}

	/// <summary>Something a formula can name: a grid, band, column, cell, summary.</summary>
	public partial interface IUltraCalcReference
	{
		string AbsoluteName { get; }
		string ElementName { get; }
		object Context { get; }
		IUltraCalcReference Parent { get; }
		UltraCalcValue Value { get; set; }
		IUltraCalcFormula Formula { get; }
		bool IsEnumerable { get; }
		IUltraCalcReferenceCollection References { get; }
		bool IsDisposedReference { get; }
		bool IsDataReference { get; }
		bool RecalcDeferred { get; }
		IUltraCalcReference CreateReference(string referenceString);
		IUltraCalcReference ResolveReference(IUltraCalcReference reference, ResolveReferenceType referenceType);
		IUltraCalcReferenceCollection ScopedReferences(RefParser scopeRP);
	}

	/// <summary>The formula engine a control hands its formulas to.</summary>
	public partial interface IUltraCalcManager
	{
		IUltraCalcFormula CompileFormula(IUltraCalcReference baseReference, string formula);
		void AddFormula(IUltraCalcFormula formula);
		void RemoveFormula(IUltraCalcFormula formula);
		void AddReference(IUltraCalcReference reference);
		void RemoveReference(IUltraCalcReference reference);
		object PerformAction(UltraCalcAction action, object data);
		void AddParticipant(IUltraCalcParticipant participant);
		void RemoveParticipant(IUltraCalcParticipant participant);
		event UltraCalcReferenceEventHandler CalcEngineDirtyValue;
	}

	/// <summary>A control that takes part in the formula engine.</summary>
	public partial interface IUltraCalcParticipant
	{
		IUltraCalcReference RootReference { get; }
		ReferenceNode GetDesignerReferences(IFormulaProvider formulaProvider);
		bool SuppressCalcSettings { get; }
		void RecreateReference();
	}

	/// <summary>Something with a formula (a column, a summary).</summary>
	public partial interface IFormulaProvider
	{
		IUltraCalcParticipant Participant { get; }
		IUltraCalcReference Reference { get; }
		IUltraCalcManager CalcManager { get; }
	}

	/// <summary>Converts values between a formula and the owner's data.</summary>
	public partial interface IFormulaValueConverter
	{
	}

	public partial class UltraCalcReferenceEventArgs : EventArgs
	{
		private readonly IUltraCalcReference reference;

		public UltraCalcReferenceEventArgs(IUltraCalcReference reference) { this.reference = reference; }

		public IUltraCalcReference Reference { get { return this.reference; } }
	}

	/// <summary>A node of the reference tree a formula designer shows.</summary>
	public partial class ReferenceNode
	{
		private readonly IUltraCalcReference reference;
		private readonly ReferenceNode[] childNodes;
		private readonly bool isLeaf;

		public ReferenceNode(IUltraCalcReference reference, ReferenceNode[] childNodes, bool isLeaf)
		{
			this.reference = reference;
			this.childNodes = childNodes ?? new ReferenceNode[0];
			this.isLeaf = isLeaf;
		}

		public IUltraCalcReference Reference { get { return this.reference; } }
		public ReferenceNode[] ChildNodes { get { return this.childNodes; } }
		public bool IsLeaf { get { return this.isLeaf; } }
	}

	/// <summary>One step of a reference name: a name with its scope, e.g. "Column", "Rows(3)",
	/// "Rows(*)", "Rows(Key=Value)", ".." for the parent.</summary>
	[Serializable]
	public partial class RefTuple
	{
		public enum RefScope { None = 0, Any, All, Grid, Top, Parent, Row, Id, Identifier, Physical, Specific, Relative, Next, Previous }

		public enum RefType { Identifier = 0, LevelUp, Root }

		private string name;
		private RefScope scope;
		private int scopeIndex;
		private string scopeID;
		private RefType type;
		private bool marked;

		public RefTuple(string name)
		{
			this.name = name;
			this.type = name == ".." ? RefType.LevelUp : RefType.Identifier;
		}

		public RefTuple(string name, RefScope scope, int scopeIndex, string scopeID) : this(name)
		{
			this.scope = scope;
			this.scopeIndex = scopeIndex;
			this.scopeID = scopeID;
		}

		public string Name { get { return this.name; } set { this.name = value; } }
		public RefScope Scope { get { return this.scope; } set { this.scope = value; } }
		public int ScopeIndex { get { return this.scopeIndex; } set { this.scopeIndex = value; } }
		public string ScopeID { get { return this.scopeID; } set { this.scopeID = value; } }
		public RefType Type { get { return this.type; } set { this.type = value; } }
		public bool Marked { get { return this.marked; } set { this.marked = value; } }

		public override string ToString()
		{
			switch (this.scope)
			{
				case RefScope.All: return this.name + "(*)";
				case RefScope.Row:
				case RefScope.Physical: return this.name + "(" + this.scopeIndex + ")";
				case RefScope.Relative: return this.name + "(" + (this.scopeIndex >= 0 ? "+" : string.Empty) + this.scopeIndex + ")";
				case RefScope.Id:
				case RefScope.Identifier:
				case RefScope.Specific: return this.name + "(" + this.scopeID + ")";
				default: return this.name;
			}
		}
	}

	/// <summary>A reference name split into its tuples: "//control/band/column(index)".</summary>
	[Serializable]
	public partial class RefParser : IEnumerable
	{
		[Serializable]
		public partial class NameValuePair
		{
			private readonly string name;
			private readonly string value;

			public NameValuePair(string name, string value)
			{
				this.name = name;
				this.value = value;
			}

			public string Name { get { return this.name; } }
			public string Value { get { return this.value; } }
		}

		private readonly string reference;
		private readonly List<RefTuple> tuples = new List<RefTuple>();
		private readonly bool isRoot;

		public RefParser(string reference)
		{
			this.reference = reference ?? string.Empty;
			string text = this.reference.Trim();
			if (text.StartsWith("//"))
			{
				this.isRoot = true;
				text = text.Substring(2);
			}
			foreach (string part in SplitTuples(text))
			{
				if (part.Length == 0)
					continue;
				this.tuples.Add(ParseTuple(part));
			}
			if (this.isRoot && this.tuples.Count > 0 && this.tuples[0].Scope == RefTuple.RefScope.None)
				this.tuples[0].Scope = RefTuple.RefScope.Grid;
		}

		private static IEnumerable<string> SplitTuples(string text)
		{
			StringBuilder current = new StringBuilder();
			int depth = 0;
			foreach (char c in text)
			{
				if (c == '(' || c == '[') depth++;
				if (c == ')' || c == ']') depth--;
				if (c == '/' && depth == 0)
				{
					yield return current.ToString().Trim();
					current.Length = 0;
				}
				else
					current.Append(c);
			}
			yield return current.ToString().Trim();
		}

		private static RefTuple ParseTuple(string part)
		{
			if (part == "..")
				return new RefTuple("..");
			int open = part.IndexOf('(');
			if (open < 0 || !part.EndsWith(")"))
				return new RefTuple(Unbracket(part));
			string name = Unbracket(part.Substring(0, open).Trim());
			string scope = part.Substring(open + 1, part.Length - open - 2).Trim();
			if (scope == "*")
				return new RefTuple(name, RefTuple.RefScope.All, 0, null);
			int index;
			if ((scope.StartsWith("+") || scope.StartsWith("-")) && int.TryParse(scope, out index))
				return new RefTuple(name, RefTuple.RefScope.Relative, index, null);
			if (int.TryParse(scope, out index))
				return new RefTuple(name, RefTuple.RefScope.Row, index, null);
			if (scope.IndexOf('=') >= 0)
				return new RefTuple(name, RefTuple.RefScope.Id, 0, scope);
			return new RefTuple(name, RefTuple.RefScope.Identifier, 0, scope);
		}

		private static string Unbracket(string name)
		{
			if (name.StartsWith("[") && name.EndsWith("]"))
				return name.Substring(1, name.Length - 2);
			return name;
		}

		public bool IsRoot { get { return this.isRoot; } }
		public int TupleCount { get { return this.tuples.Count; } }
		public RefTuple this[int index] { get { return this.tuples[index]; } }
		public RefTuple LastTuple { get { return this.tuples.Count > 0 ? this.tuples[this.tuples.Count - 1] : null; } }
		public RefTuple FirstTuple { get { return this.tuples.Count > 0 ? this.tuples[0] : null; } }
		public bool IsFullyQualified { get { return this.isRoot; } }
		public bool IsRelative { get { return !this.isRoot; } }

		public IEnumerator GetEnumerator() { return this.tuples.GetEnumerator(); }

		public override string ToString()
		{
			StringBuilder sb = new StringBuilder(this.isRoot ? "//" : string.Empty);
			for (int i = 0; i < this.tuples.Count; i++)
			{
				if (i > 0)
					sb.Append('/');
				sb.Append(this.tuples[i].ToString());
			}
			return sb.ToString();
		}

		/// <summary>Splits "a=1,b=2" into pairs; errorString tells what is wrong when it can't.</summary>
		public static NameValuePair[] ParseNameValuePairs(string text, ref string errorString)
		{
			errorString = null;
			List<NameValuePair> pairs = new List<NameValuePair>();
			if (string.IsNullOrEmpty(text))
				return pairs.ToArray();
			foreach (string part in text.Split(','))
			{
				int eq = part.IndexOf('=');
				if (eq <= 0)
				{
					errorString = "Invalid name-value pair: " + part;
					return null;
				}
				string value = part.Substring(eq + 1).Trim();
				if (value.Length >= 2 && value.StartsWith("\"") && value.EndsWith("\""))
					value = value.Substring(1, value.Length - 2);
				pairs.Add(new NameValuePair(Unbracket(part.Substring(0, eq).Trim()), value));
			}
			return pairs.ToArray();
		}
	}

	/// <summary>The base of references: keeps the parsed name, value and formula; what finds and
	/// resolves other references is left to the control's references.</summary>
	public abstract partial class RefBase : IUltraCalcReference
	{
		private UltraCalcValue value;
		private RefParser parsedReference;

		protected RefBase() { }

		public abstract RefBase BaseParent { get; }

		public abstract string ElementName { get; }

		public virtual IUltraCalcReference Parent { get { return this.BaseParent; } }

		public virtual object Context { get { return null; } }

		/// <summary>The full name: the parent's, then this element's name.</summary>
		public virtual string AbsoluteName
		{
			get
			{
				RefBase parent = this.BaseParent;
				if (parent == null)
					return "//" + this.ElementName;
				return parent.AbsoluteName + "/" + this.ElementName;
			}
		}

		public virtual RefParser ParsedReference
		{
			get
			{
				if (this.parsedReference == null)
					this.parsedReference = new RefParser(this.AbsoluteName);
				return this.parsedReference;
			}
		}

		protected void DirtyParsedReference() { this.parsedReference = null; }

		public virtual UltraCalcValue Value
		{
			get { return this.value ?? new UltraCalcValue(null); }
			set { this.value = value; }
		}

		public virtual IUltraCalcFormula Formula { get { return null; } }

		public bool HasFormula { get { return this.Formula != null; } }

		public virtual bool IsEnumerable { get { return false; } }

		public virtual IUltraCalcReferenceCollection References { get { return null; } }

		public virtual bool IsDisposedReference { get { return false; } }

		public virtual bool IsDataReference { get { return false; } }

		public virtual bool RecalcDeferred { get { return false; } }

		/// <summary>The reference the name leads to from here.</summary>
		public virtual IUltraCalcReference CreateReference(string referenceString)
		{
			RefParser rp = new RefParser(referenceString);
			IUltraCalcReference current = rp.IsRoot ? this.Root : this;
			bool first = true;
			foreach (RefTuple tuple in rp)
			{
				if (first && rp.IsRoot)
				{
					first = false;
					continue;
				}
				first = false;
				RefBase r = current as RefBase;
				if (r == null)
					return null;
				if (tuple.Type == RefTuple.RefType.LevelUp)
				{
					current = r.BaseParent;
					continue;
				}
				switch (tuple.Scope)
				{
					case RefTuple.RefScope.All: current = r.FindAll(tuple.Name); break;
					case RefTuple.RefScope.Row:
					case RefTuple.RefScope.Physical: current = r.FindItem(tuple.Name, tuple.ScopeIndex, false); break;
					case RefTuple.RefScope.Relative: current = r.FindItem(tuple.Name, tuple.ScopeIndex, true); break;
					case RefTuple.RefScope.Id:
					case RefTuple.RefScope.Identifier: current = r.FindItem(tuple.Name, tuple.ScopeID); break;
					default: current = r.FindItem(tuple.Name); break;
				}
				if (current == null)
					return null;
			}
			return current;
		}

		private IUltraCalcReference Root
		{
			get
			{
				RefBase r = this;
				while (r.BaseParent != null)
					r = r.BaseParent;
				return r;
			}
		}

		public virtual IUltraCalcReference ResolveReference(IUltraCalcReference reference, ResolveReferenceType referenceType)
		{
			return reference;
		}

		public virtual IUltraCalcReferenceCollection ScopedReferences(RefParser scopeRP)
		{
			return null;
		}

		public virtual IUltraCalcReference FindItem(string name) { return null; }
		public virtual IUltraCalcReference FindItem(string name, string index) { return null; }
		public virtual IUltraCalcReference FindItem(string name, int index, bool isRelative) { return null; }
		public virtual IUltraCalcReference FindAll(string name) { return null; }
		public virtual IUltraCalcReference FindSummaryItem(string name) { return null; }

		public override string ToString()
		{
			return this.AbsoluteName;
		}
	}

	/// <summary>A reference that could not be made: its name and why.</summary>
	public partial class UltraCalcReferenceError : RefBase
	{
		private readonly string name;
		private readonly string message;

		public UltraCalcReferenceError(string name, string message)
		{
			this.name = name;
			this.message = message;
		}

		public string Message { get { return this.message; } }

		public override RefBase BaseParent { get { return null; } }
		public override string ElementName { get { return this.name; } }
		public override string AbsoluteName { get { return this.name; } }
		public override UltraCalcValue Value
		{
			get { return new UltraCalcValue(new UltraCalcErrorValue(UltraCalcErrorCode.Reference, this.message)); }
			set { }
		}
	}

	/// <summary>A reference taken without the anchor of a particular row.</summary>
	public partial class RefUnAnchored : RefBase
	{
		private readonly RefBase wrapped;
		private RefParser relativeReference;

		public RefUnAnchored(RefBase reference) { this.wrapped = reference; }

		public RefBase WrappedReference { get { return this.wrapped; } }

		/// <summary>The name as it was written, relative to where it is used.</summary>
		public RefParser RelativeReference
		{
			get { return this.relativeReference; }
			set { this.relativeReference = value; }
		}

		public override RefBase BaseParent { get { return this.wrapped != null ? this.wrapped.BaseParent : null; } }
		public override string ElementName { get { return this.wrapped != null ? this.wrapped.ElementName : string.Empty; } }
		public override string AbsoluteName { get { return this.wrapped != null ? this.wrapped.AbsoluteName : string.Empty; } }
		public override object Context { get { return this.wrapped != null ? this.wrapped.Context : null; } }
		public override RefParser ParsedReference { get { return this.wrapped != null ? this.wrapped.ParsedReference : base.ParsedReference; } }
		public override UltraCalcValue Value { get { return this.wrapped != null ? this.wrapped.Value : base.Value; } set { if (this.wrapped != null) this.wrapped.Value = value; } }
		public override IUltraCalcFormula Formula { get { return this.wrapped != null ? this.wrapped.Formula : null; } }
		public override bool IsEnumerable { get { return this.wrapped != null && this.wrapped.IsEnumerable; } }
		public override bool IsDisposedReference { get { return this.wrapped == null || this.wrapped.IsDisposedReference; } }
	}
}
