// Stand-in for the control suite's scroll bar library (Infragistics.Win.UltraWinScrollBar):
// the look of a control's scroll bars (appearance and view style), kept and copied.
using System;
using System.ComponentModel;
using System.Runtime.Serialization;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinScrollBar
{
	public enum ScrollBarViewStyle { Default = 0, Standard, Office2007, XP }

	public enum ScrollBarLookPropIds { Appearance = 1, ViewStyle }

	[Serializable, TypeConverter(typeof(ExpandableObjectConverter))]
	public partial class ScrollBarLook : SubObjectBase, ICloneable
	{
		[NonSerialized]
		private AppearancesCollection appearances;
		private AppearanceHolder appearanceHolder;
		private ScrollBarViewStyle viewStyle;

		public ScrollBarLook() { }

		public ScrollBarLook(AppearancesCollection appearances) { this.appearances = appearances; }

		/// <summary>Gives the look the collection shared appearances come from.</summary>
		public void InitializeAppearances(AppearancesCollection appearances)
		{
			this.appearances = appearances;
			if (this.appearanceHolder != null)
				this.appearanceHolder.Collection = appearances;
		}

		public AppearanceBase Appearance
		{
			get
			{
				if (this.appearanceHolder == null)
				{
					this.appearanceHolder = new AppearanceHolder();
					this.appearanceHolder.Collection = this.appearances;
					this.appearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}
				return this.appearanceHolder.Appearance;
			}
			set
			{
				AppearanceBase current = this.Appearance;
				this.appearanceHolder.Appearance = value;
			}
		}

		public bool HasAppearance { get { return this.appearanceHolder != null && this.appearanceHolder.HasAppearance; } }

		public ScrollBarViewStyle ViewStyle
		{
			get { return this.viewStyle; }
			set
			{
				if (this.viewStyle != value)
				{
					this.viewStyle = value;
					this.NotifyPropChange(ScrollBarLookPropIds.ViewStyle);
				}
			}
		}

		protected override void OnSubObjectPropChanged(PropChangeInfo propChange)
		{
			this.NotifyPropChange(ScrollBarLookPropIds.Appearance, propChange);
		}

		public bool ShouldSerialize()
		{
			return this.viewStyle != ScrollBarViewStyle.Default || (this.appearanceHolder != null && this.appearanceHolder.ShouldSerialize());
		}

		public void Reset()
		{
			this.viewStyle = ScrollBarViewStyle.Default;
			if (this.appearanceHolder != null)
				this.appearanceHolder.Reset();
			this.NotifyPropChange(ScrollBarLookPropIds.ViewStyle);
		}

		public ScrollBarLook Clone()
		{
			ScrollBarLook copy = new ScrollBarLook(this.appearances);
			copy.viewStyle = this.viewStyle;
			if (this.appearanceHolder != null)
			{
				copy.appearanceHolder = this.appearanceHolder.Clone();
				copy.appearanceHolder.SubObjectPropChanged += copy.SubObjectPropChangeHandler;
			}
			return copy;
		}

		object ICloneable.Clone() { return this.Clone(); }
	}
}

namespace Infragistics.Win.UltraWinScrollBar
{
	/// <summary>The state of one scroll bar (a scroll region's): its range and position, whether it
	/// shows and is enabled, and the look it draws with.</summary>
	public partial class ScrollBarInfo
	{
		private ScrollBarLook scrollBarLook;
		private int minimum;
		private int maximum = 100;
		private int value;
		private int smallChange = 1;
		private int largeChange = 10;

		public ScrollBarInfo() { }

		public ScrollBarInfo(ScrollBarLook scrollBarLook) { this.scrollBarLook = scrollBarLook; }

		public ScrollBarLook ScrollBarLook { get { return this.scrollBarLook; } set { this.scrollBarLook = value; } }

		public bool Visible { get; set; }
		public bool Enabled { get; set; }
		public bool PriorityScrolling { get; set; }

		/// <summary>Enabled, and there is something to scroll.</summary>
		public bool EnabledResolved { get { return this.Enabled && this.maximum > this.minimum; } }

		public int Minimum { get { return this.minimum; } set { this.minimum = value; this.Value = this.value; } }
		public int Maximum { get { return this.maximum; } set { this.maximum = value; this.Value = this.value; } }
		public int SmallChange { get { return this.smallChange; } set { this.smallChange = value; } }
		public int LargeChange { get { return this.largeChange; } set { this.largeChange = value; } }

		/// <summary>The position, kept between Minimum and Maximum.</summary>
		public int Value
		{
			get { return this.value; }
			set { this.value = Math.Max(this.minimum, Math.Min(this.maximum, value)); }
		}
	}
}
