// Stand-in for the control suite's shared library (Infragistics.Shared): the constraints a
// value must meet (range, length, pattern, list of allowed values), as an XML schema gives
// them, with a check of a value against them.
using System;
using System.Collections;
using System.Text.RegularExpressions;

namespace Infragistics.Shared
{
	[Flags]
	public enum XsdConstraintFlags
	{
		None = 0, Enumeration = 1, FixedValue = 2, MaxExclusive = 4, MaxInclusive = 8, MaxLength = 16, MinExclusive = 32,
		MinInclusive = 64, MinLength = 128, Nullable = 256, RegexPattern = 512, DefaultValue = 1024,
	}

	[Flags]
	public enum ValueConstraintFlags
	{
		None = 0, Enumeration = 1, FixedValue = 2, MaxExclusive = 4, MaxInclusive = 8, MaxLength = 16, MinExclusive = 32,
		MinInclusive = 64, MinLength = 128, Nullable = 256, RegexPattern = 512, All = 1023,
	}

	[Serializable]
	public partial class ValueConstraint : ICloneable
	{
		private Infragistics.Win.IValueList enumeration;
		private object fixedValue, maxExclusive, maxInclusive, minExclusive, minInclusive;
		private int maxLength, minLength;
		private string regexPattern;
		private Type validateAsType = typeof(object);

		public ValueConstraint() { }

		/// <summary>The values allowed (a value list), or Nothing for any.</summary>
		public Infragistics.Win.IValueList Enumeration { get { return this.enumeration; } set { this.enumeration = value; } }
		public object FixedValue { get { return this.fixedValue; } set { this.fixedValue = value; } }
		public object MaxExclusive { get { return this.maxExclusive; } set { this.maxExclusive = value; } }
		public object MaxInclusive { get { return this.maxInclusive; } set { this.maxInclusive = value; } }
		public object MinExclusive { get { return this.minExclusive; } set { this.minExclusive = value; } }
		public object MinInclusive { get { return this.minInclusive; } set { this.minInclusive = value; } }
		public int MaxLength { get { return this.maxLength; } set { this.maxLength = value; } }
		public int MinLength { get { return this.minLength; } set { this.minLength = value; } }
		public string RegexPattern { get { return this.regexPattern; } set { this.regexPattern = value; } }
		public Type ValidateAsType { get { return this.validateAsType; } set { this.validateAsType = value ?? typeof(object); } }

		public bool HasEnumeration { get { return this.enumeration != null && this.enumeration.ItemCount > 0; } }
		public bool HasMaxLength { get { return this.maxLength > 0; } }
		public bool HasMinLength { get { return this.minLength > 0; } }
		public bool HasRegexPattern { get { return !string.IsNullOrEmpty(this.regexPattern); } }

		public void ResetFixedValue() { this.fixedValue = null; }

		/// <summary>Takes over the other constraint's settings named in flags that it has.</summary>
		public void Merge(ValueConstraint source, ValueConstraintFlags flags)
		{
			if (source == null)
				return;
			if ((flags & ValueConstraintFlags.Enumeration) != 0 && source.HasEnumeration) this.enumeration = source.enumeration;
			if ((flags & ValueConstraintFlags.FixedValue) != 0 && source.fixedValue != null) this.fixedValue = source.fixedValue;
			if ((flags & ValueConstraintFlags.MaxExclusive) != 0 && source.maxExclusive != null) this.maxExclusive = source.maxExclusive;
			if ((flags & ValueConstraintFlags.MaxInclusive) != 0 && source.maxInclusive != null) this.maxInclusive = source.maxInclusive;
			if ((flags & ValueConstraintFlags.MinExclusive) != 0 && source.minExclusive != null) this.minExclusive = source.minExclusive;
			if ((flags & ValueConstraintFlags.MinInclusive) != 0 && source.minInclusive != null) this.minInclusive = source.minInclusive;
			if ((flags & ValueConstraintFlags.MaxLength) != 0 && source.HasMaxLength) this.maxLength = source.maxLength;
			if ((flags & ValueConstraintFlags.MinLength) != 0 && source.HasMinLength) this.minLength = source.minLength;
			if ((flags & ValueConstraintFlags.RegexPattern) != 0 && source.HasRegexPattern) this.regexPattern = source.regexPattern;
		}

		public void Merge(ValueConstraint source)
		{
			this.Merge(source, ValueConstraintFlags.All);
		}

		public void InitializeFrom(ValueConstraint source, bool includeValidateAsType)
		{
			Type type = this.validateAsType;
			this.InitializeFrom(source);
			if (!includeValidateAsType)
				this.validateAsType = type;
		}

		public void InitializeFrom(ValueConstraint source)
		{
			this.Reset();
			this.Merge(source, ValueConstraintFlags.All);
			if (source != null)
				this.validateAsType = source.validateAsType;
		}

		public void Reset()
		{
			this.enumeration = null;
			this.fixedValue = this.maxExclusive = this.maxInclusive = this.minExclusive = this.minInclusive = null;
			this.maxLength = this.minLength = 0;
			this.regexPattern = null;
			this.validateAsType = typeof(object);
		}

		public object Clone()
		{
			ValueConstraint copy = new ValueConstraint();
			copy.InitializeFrom(this);
			return copy;
		}
	}
}
