// Stand-in for the control suite's Windows Forms base library (Infragistics.Win): appearances
// (AppearanceData, AppearanceBase, Appearance, AppearanceHolder, AppearancesCollection,
// FontData). Plain stand-ins: they keep what was set and merge it into an AppearanceData for
// the properties asked for and not yet resolved.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win
{
	/// <summary>A resolved appearance: the values of the properties that have been set.</summary>
	public partial struct AppearanceData
	{
		private AppearancePropFlags setProps;
		private Color backColor, backColor2, backColorDisabled, backColorDisabled2, borderColor, borderColor3DBase, foreColor, foreColorDisabled;
		private Cursor cursor;
		private object image;
		private Image imageBackground;
		private HAlign imageHAlign, textHAlign;
		private VAlign imageVAlign, textVAlign;
		private GradientStyle backGradientStyle;
		private TextTrimming textTrimming;
		private FontData fontData;

		public Color BackColor { get { return this.backColor; } set { this.backColor = value; this.Mark(AppearancePropFlags.BackColor, !value.IsEmpty); } }
		public Color BackColor2 { get { return this.backColor2; } set { this.backColor2 = value; this.Mark(AppearancePropFlags.BackColor2, !value.IsEmpty); } }
		public Color BackColorDisabled { get { return this.backColorDisabled; } set { this.backColorDisabled = value; this.Mark(AppearancePropFlags.BackColorDisabled, !value.IsEmpty); } }
		public Color BackColorDisabled2 { get { return this.backColorDisabled2; } set { this.backColorDisabled2 = value; this.Mark(AppearancePropFlags.BackColorDisabled2, !value.IsEmpty); } }
		public Color BorderColor3DBase { get { return this.borderColor3DBase; } set { this.borderColor3DBase = value; this.Mark(AppearancePropFlags.BorderColor3DBase, !value.IsEmpty); } }
		public Color BorderColor { get { return this.borderColor; } set { this.borderColor = value; this.Mark(AppearancePropFlags.BorderColor, !value.IsEmpty); } }
		public Color ForeColor { get { return this.foreColor; } set { this.foreColor = value; this.Mark(AppearancePropFlags.ForeColor, !value.IsEmpty); } }
		public Color ForeColorDisabled { get { return this.foreColorDisabled; } set { this.foreColorDisabled = value; this.Mark(AppearancePropFlags.ForeColorDisabled, !value.IsEmpty); } }
		public Cursor Cursor { get { return this.cursor; } set { this.cursor = value; this.Mark(AppearancePropFlags.Cursor, value != null); } }
		public object Image { get { return this.image; } set { this.image = value; this.Mark(AppearancePropFlags.Image, value != null); } }
		public Image ImageBackground { get { return this.imageBackground; } set { this.imageBackground = value; this.Mark(AppearancePropFlags.ImageBackground, value != null); } }
		public HAlign ImageHAlign { get { return this.imageHAlign; } set { this.imageHAlign = value; this.Mark(AppearancePropFlags.ImageHAlign, value != HAlign.Default); } }
		public VAlign ImageVAlign { get { return this.imageVAlign; } set { this.imageVAlign = value; this.Mark(AppearancePropFlags.ImageVAlign, value != VAlign.Default); } }
		public HAlign TextHAlign { get { return this.textHAlign; } set { this.textHAlign = value; this.Mark(AppearancePropFlags.TextHAlign, value != HAlign.Default); } }
		public VAlign TextVAlign { get { return this.textVAlign; } set { this.textVAlign = value; this.Mark(AppearancePropFlags.TextVAlign, value != VAlign.Default); } }
		public GradientStyle BackGradientStyle { get { return this.backGradientStyle; } set { this.backGradientStyle = value; this.Mark(AppearancePropFlags.BackGradientStyle, value != GradientStyle.Default); } }
		public TextTrimming TextTrimming { get { return this.textTrimming; } set { this.textTrimming = value; this.Mark(AppearancePropFlags.TextTrimming, value != TextTrimming.Default); } }

		public FontData FontData
		{
			get
			{
				if (this.fontData == null)
					this.fontData = new FontData();
				return this.fontData;
			}
		}

		public bool HasFontData { get { return this.fontData != null && this.fontData.ShouldSerialize(); } }

		private void Mark(AppearancePropFlags flag, bool set)
		{
			if (set)
				this.setProps |= flag;
			else
				this.setProps &= ~flag;
		}

		public bool HasPropertyBeenSet(AppearancePropFlags prop)
		{
			if ((prop & AppearancePropFlags.FontData) != 0 && this.HasFontData)
				return true;
			return (this.setProps & prop) != 0;
		}

		/// <summary>The image, looked up in the image list when it is an index.</summary>
		public Image GetImage(ImageList imageList)
		{
			Image img = this.image as Image;
			if (img != null)
				return img;
			if (this.image is int && imageList != null)
			{
				int index = (int)this.image;
				if (index >= 0 && index < imageList.Images.Count)
					return imageList.Images[index];
			}
			string key = this.image as string;
			if (key != null && imageList != null && imageList.Images.ContainsKey(key))
				return imageList.Images[key];
			return null;
		}

		/// <summary>A font made from the base font with this appearance's font data applied.</summary>
		public Font CreateFont(Font baseFont)
		{
			if (this.fontData == null)
				return null;
			return this.fontData.CreateFont(baseFont);
		}

		/// <summary>Copies into target every property asked for in props that source has set, and
		/// clears those bits from props.</summary>
		public static void Merge(ref AppearanceData target, ref AppearanceData source, ref AppearancePropFlags props)
		{
			AppearancePropFlags take = props & (source.setProps | (source.HasFontData ? AppearancePropFlags.FontData : 0));
			if (take == 0)
				return;
			if ((take & AppearancePropFlags.BackColor) != 0) target.BackColor = source.backColor;
			if ((take & AppearancePropFlags.BackColor2) != 0) target.BackColor2 = source.backColor2;
			if ((take & AppearancePropFlags.BackColorDisabled) != 0) target.BackColorDisabled = source.backColorDisabled;
			if ((take & AppearancePropFlags.BorderColor) != 0) target.BorderColor = source.borderColor;
			if ((take & AppearancePropFlags.BackColorDisabled2) != 0) target.BackColorDisabled2 = source.backColorDisabled2;
			if ((take & AppearancePropFlags.BorderColor3DBase) != 0) target.BorderColor3DBase = source.borderColor3DBase;
			if ((take & AppearancePropFlags.ForeColor) != 0) target.ForeColor = source.foreColor;
			if ((take & AppearancePropFlags.ForeColorDisabled) != 0) target.ForeColorDisabled = source.foreColorDisabled;
			if ((take & AppearancePropFlags.Cursor) != 0) target.Cursor = source.cursor;
			if ((take & AppearancePropFlags.Image) != 0) target.Image = source.image;
			if ((take & AppearancePropFlags.ImageBackground) != 0) target.ImageBackground = source.imageBackground;
			if ((take & AppearancePropFlags.ImageHAlign) != 0) target.ImageHAlign = source.imageHAlign;
			if ((take & AppearancePropFlags.ImageVAlign) != 0) target.ImageVAlign = source.imageVAlign;
			if ((take & AppearancePropFlags.TextHAlign) != 0) target.TextHAlign = source.textHAlign;
			if ((take & AppearancePropFlags.TextVAlign) != 0) target.TextVAlign = source.textVAlign;
			if ((take & AppearancePropFlags.BackGradientStyle) != 0) target.BackGradientStyle = source.backGradientStyle;
			if ((take & AppearancePropFlags.TextTrimming) != 0) target.TextTrimming = source.textTrimming;
			if ((take & AppearancePropFlags.FontData) != 0) target.FontData.InitializeFrom(source.fontData);
			props &= ~take;
		}
	}

	/// <summary>Font settings of an appearance; Default keeps the base font's.</summary>
	[Serializable, TypeConverter(typeof(ExpandableObjectConverter))]
	public partial class FontData : SubObjectBase
	{
		private DefaultableBoolean bold, italic, underline, strikeout;
		private string name;
		private float sizeInPoints;

		public DefaultableBoolean Bold { get { return this.bold; } set { this.bold = value; this.NotifyPropChange(AppearancePropIds.FontData); } }
		public DefaultableBoolean Italic { get { return this.italic; } set { this.italic = value; this.NotifyPropChange(AppearancePropIds.FontData); } }
		public DefaultableBoolean Underline { get { return this.underline; } set { this.underline = value; this.NotifyPropChange(AppearancePropIds.FontData); } }
		public DefaultableBoolean Strikeout { get { return this.strikeout; } set { this.strikeout = value; this.NotifyPropChange(AppearancePropIds.FontData); } }
		public string Name { get { return this.name; } set { this.name = value; this.NotifyPropChange(AppearancePropIds.FontData); } }
		public float SizeInPoints { get { return this.sizeInPoints; } set { this.sizeInPoints = value; this.NotifyPropChange(AppearancePropIds.FontData); } }

		public bool ShouldSerialize()
		{
			return this.bold != DefaultableBoolean.Default || this.italic != DefaultableBoolean.Default
				|| this.underline != DefaultableBoolean.Default || this.strikeout != DefaultableBoolean.Default
				|| !string.IsNullOrEmpty(this.name) || this.sizeInPoints > 0;
		}

		public void Reset()
		{
			this.bold = this.italic = this.underline = this.strikeout = DefaultableBoolean.Default;
			this.name = null;
			this.sizeInPoints = 0;
			this.NotifyPropChange(AppearancePropIds.FontData);
		}

		internal void InitializeFrom(FontData source)
		{
			if (source == null)
				return;
			if (source.bold != DefaultableBoolean.Default) this.bold = source.bold;
			if (source.italic != DefaultableBoolean.Default) this.italic = source.italic;
			if (source.underline != DefaultableBoolean.Default) this.underline = source.underline;
			if (source.strikeout != DefaultableBoolean.Default) this.strikeout = source.strikeout;
			if (!string.IsNullOrEmpty(source.name)) this.name = source.name;
			if (source.sizeInPoints > 0) this.sizeInPoints = source.sizeInPoints;
		}

		public Font CreateFont(Font baseFont)
		{
			if (baseFont == null)
				baseFont = Control.DefaultFont;
			FontStyle style = baseFont.Style;
			style = Apply(style, FontStyle.Bold, this.bold);
			style = Apply(style, FontStyle.Italic, this.italic);
			style = Apply(style, FontStyle.Underline, this.underline);
			style = Apply(style, FontStyle.Strikeout, this.strikeout);
			string family = string.IsNullOrEmpty(this.name) ? baseFont.FontFamily.Name : this.name;
			float size = this.sizeInPoints > 0 ? this.sizeInPoints : baseFont.SizeInPoints;
			return new Font(family, size, style, GraphicsUnit.Point);
		}

		private static FontStyle Apply(FontStyle style, FontStyle flag, DefaultableBoolean value)
		{
			if (value == DefaultableBoolean.True)
				return style | flag;
			if (value == DefaultableBoolean.False)
				return style & ~flag;
			return style;
		}
	}

	/// <summary>The base of appearances: what an owner holds and merges from.</summary>
	[Serializable, TypeConverter(typeof(ExpandableObjectConverter))]
	public abstract partial class AppearanceBase : KeyedSubObjectBase
	{
		protected AppearanceBase() { }

		protected AppearanceBase(string key) : base(key) { }

		public abstract AppearanceData Data { get; }

		public abstract Color BackColor { get; set; }
		public abstract Color BackColor2 { get; set; }
		public abstract Color BackColorDisabled { get; set; }
		public abstract Color BorderColor { get; set; }
		public abstract Color ForeColor { get; set; }
		public abstract Color ForeColorDisabled { get; set; }
		public abstract Cursor Cursor { get; set; }
		public abstract object Image { get; set; }
		public abstract Image ImageBackground { get; set; }
		public abstract HAlign ImageHAlign { get; set; }
		public abstract VAlign ImageVAlign { get; set; }
		public abstract HAlign TextHAlign { get; set; }
		public abstract VAlign TextVAlign { get; set; }
		public abstract GradientStyle BackGradientStyle { get; set; }
		public abstract FontData FontData { get; }

		public bool HasFontData { get { return this.Data.HasFontData; } }

		/// <summary>True when any of the given properties has been set.</summary>
		public bool HavePropertiesBeenSet(AppearancePropFlags props)
		{
			return this.Data.HasPropertyBeenSet(props);
		}

		/// <summary>Merges this appearance's set properties that are asked for into appData.</summary>
		public void MergeData(ref AppearanceData appData, ref AppearancePropFlags requestedProps)
		{
			AppearanceData data = this.Data;
			AppearanceData.Merge(ref appData, ref data, ref requestedProps);
		}

		public Font CreateFont(Font baseFont)
		{
			return this.Data.CreateFont(baseFont);
		}

		public abstract bool ShouldSerialize();

		public abstract void Reset();

		public abstract object Clone();
	}

	/// <summary>An appearance that keeps its own settings.</summary>
	[Serializable]
	public partial class Appearance : AppearanceBase, ISerializable, ICloneable
	{
		private AppearanceData data;
		private FontData fontData;

		public Appearance() { }

		public Appearance(string key) : base(key) { }

		protected Appearance(SerializationInfo info, StreamingContext context)
		{
			foreach (SerializationEntry entry in info)
			{
				switch (entry.Name)
				{
					case "Key": this.Key = (string)entry.Value; break;
					case "BackColor": this.data.BackColor = (Color)entry.Value; break;
					case "BackColor2": this.data.BackColor2 = (Color)entry.Value; break;
					case "BackColorDisabled": this.data.BackColorDisabled = (Color)entry.Value; break;
					case "BorderColor": this.data.BorderColor = (Color)entry.Value; break;
					case "ForeColor": this.data.ForeColor = (Color)entry.Value; break;
					case "ForeColorDisabled": this.data.ForeColorDisabled = (Color)entry.Value; break;
					case "Image": this.data.Image = entry.Value; break;
					case "ImageHAlign": this.data.ImageHAlign = (HAlign)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(HAlign), HAlign.Default); break;
					case "ImageVAlign": this.data.ImageVAlign = (VAlign)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(VAlign), VAlign.Default); break;
					case "TextHAlign": this.data.TextHAlign = (HAlign)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(HAlign), HAlign.Default); break;
					case "TextVAlign": this.data.TextVAlign = (VAlign)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(VAlign), VAlign.Default); break;
					case "BackGradientStyle": this.data.BackGradientStyle = (GradientStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, typeof(GradientStyle), GradientStyle.Default); break;
					case "FontData": this.fontData = entry.Value as FontData; break;
					case "Tag": this.DeserializeTag(entry); break;
				}
			}
		}

		[OnDeserialized]
		private void OnAppearanceDeserialized(StreamingContext context)
		{
			if (this.fontData != null)
				this.fontData.SubObjectPropChanged += this.SubObjectPropChangeHandler;
		}

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			if (this.ShouldSerializeKey()) info.AddValue("Key", this.Key);
			if (this.data.HasPropertyBeenSet(AppearancePropFlags.BackColor)) info.AddValue("BackColor", this.data.BackColor);
			if (this.data.HasPropertyBeenSet(AppearancePropFlags.BackColor2)) info.AddValue("BackColor2", this.data.BackColor2);
			if (this.data.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled)) info.AddValue("BackColorDisabled", this.data.BackColorDisabled);
			if (this.data.HasPropertyBeenSet(AppearancePropFlags.BorderColor)) info.AddValue("BorderColor", this.data.BorderColor);
			if (this.data.HasPropertyBeenSet(AppearancePropFlags.ForeColor)) info.AddValue("ForeColor", this.data.ForeColor);
			if (this.data.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled)) info.AddValue("ForeColorDisabled", this.data.ForeColorDisabled);
			if (this.data.Image != null && Infragistics.Shared.Serialization.Utils.IsSafelySerializable(this.data.Image)) info.AddValue("Image", this.data.Image);
			if (this.data.ImageHAlign != HAlign.Default) Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ImageHAlign", this.data.ImageHAlign);
			if (this.data.ImageVAlign != VAlign.Default) Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "ImageVAlign", this.data.ImageVAlign);
			if (this.data.TextHAlign != HAlign.Default) Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "TextHAlign", this.data.TextHAlign);
			if (this.data.TextVAlign != VAlign.Default) Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "TextVAlign", this.data.TextVAlign);
			if (this.data.BackGradientStyle != GradientStyle.Default) Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "BackGradientStyle", this.data.BackGradientStyle);
			if (this.fontData != null && this.fontData.ShouldSerialize()) info.AddValue("FontData", this.fontData);
			this.SerializeTag(info);
		}

		public override AppearanceData Data
		{
			get
			{
				AppearanceData copy = this.data;
				if (this.fontData != null && this.fontData.ShouldSerialize())
					copy.FontData.InitializeFrom(this.fontData);
				return copy;
			}
		}

		private void Changed(AppearancePropIds id)
		{
			this.NotifyPropChange(id);
		}

		public override Color BackColor { get { return this.data.BackColor; } set { this.data.BackColor = value; this.Changed(AppearancePropIds.BackColor); } }
		public override Color BackColor2 { get { return this.data.BackColor2; } set { this.data.BackColor2 = value; this.Changed(AppearancePropIds.BackColor2); } }
		public override Color BackColorDisabled { get { return this.data.BackColorDisabled; } set { this.data.BackColorDisabled = value; this.Changed(AppearancePropIds.BackColorDisabled); } }
		public override Color BorderColor { get { return this.data.BorderColor; } set { this.data.BorderColor = value; this.Changed(AppearancePropIds.BorderColor); } }
		public override Color ForeColor { get { return this.data.ForeColor; } set { this.data.ForeColor = value; this.Changed(AppearancePropIds.ForeColor); } }
		public override Color ForeColorDisabled { get { return this.data.ForeColorDisabled; } set { this.data.ForeColorDisabled = value; this.Changed(AppearancePropIds.ForeColorDisabled); } }
		public override Cursor Cursor { get { return this.data.Cursor; } set { this.data.Cursor = value; this.Changed(AppearancePropIds.Cursor); } }
		public override object Image { get { return this.data.Image; } set { this.data.Image = value; this.Changed(AppearancePropIds.Image); } }
		public override Image ImageBackground { get { return this.data.ImageBackground; } set { this.data.ImageBackground = value; this.Changed(AppearancePropIds.ImageBackground); } }
		public override HAlign ImageHAlign { get { return this.data.ImageHAlign; } set { this.data.ImageHAlign = value; this.Changed(AppearancePropIds.ImageHAlign); } }
		public override VAlign ImageVAlign { get { return this.data.ImageVAlign; } set { this.data.ImageVAlign = value; this.Changed(AppearancePropIds.ImageVAlign); } }
		public override HAlign TextHAlign { get { return this.data.TextHAlign; } set { this.data.TextHAlign = value; this.Changed(AppearancePropIds.TextHAlign); } }
		public override VAlign TextVAlign { get { return this.data.TextVAlign; } set { this.data.TextVAlign = value; this.Changed(AppearancePropIds.TextVAlign); } }
		public override GradientStyle BackGradientStyle { get { return this.data.BackGradientStyle; } set { this.data.BackGradientStyle = value; this.Changed(AppearancePropIds.BackGradientStyle); } }
		public TextTrimming TextTrimming { get { return this.data.TextTrimming; } set { this.data.TextTrimming = value; this.Changed(AppearancePropIds.TextTrimming); } }

		public override FontData FontData
		{
			get
			{
				if (this.fontData == null)
				{
					this.fontData = new FontData();
					this.fontData.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}
				return this.fontData;
			}
		}

		protected override void OnSubObjectPropChanged(PropChangeInfo propChange)
		{
			this.NotifyPropChange(AppearancePropIds.FontData, propChange);
		}

		public override bool ShouldSerialize()
		{
			return this.data.HasPropertyBeenSet(AppearancePropFlags.All) || (this.fontData != null && this.fontData.ShouldSerialize()) || this.ShouldSerializeTag();
		}

		public override void Reset()
		{
			this.data = new AppearanceData();
			if (this.fontData != null)
				this.fontData.Reset();
			this.NotifyPropChange(AppearancePropIds.Appearance);
		}

		public override object Clone()
		{
			Appearance copy = new Appearance(this.Key);
			copy.data = this.data;
			if (this.fontData != null)
				copy.FontData.InitializeFrom(this.fontData);
			return copy;
		}
	}

	/// <summary>The appearances a control shares, by key.</summary>
	[Serializable]
	public partial class AppearancesCollection : KeyedSubObjectsCollectionBase
	{
		[NonSerialized]
		private IComponent component;

		[NonSerialized]
		private object owner;

		public AppearancesCollection() { }

		/// <summary>A collection belonging to the given owner (a layout).</summary>
		public AppearancesCollection(object owner) { this.owner = owner; }

		public object Owner { get { return this.owner; } }

		/// <summary>Ties the collection to the component that owns it.</summary>
		public void Initialize(IComponent component)
		{
			this.component = component;
		}

		public override bool IsReadOnly { get { return false; } }

		public AppearanceBase this[int index] { get { return (AppearanceBase)this.GetItem(index); } }

		public AppearanceBase this[string key] { get { return (AppearanceBase)this.GetItem(key); } }

		public Appearance Add(string key)
		{
			this.ValidateKeyDoesNotExist(key);
			Appearance appearance = new Appearance(key);
			this.Add(appearance);
			return appearance;
		}

		public int Add(AppearanceBase appearance)
		{
			int index = this.InternalAdd(appearance);
			appearance.SubObjectPropChanged += this.SubObjectPropChangeHandler;
			this.NotifyPropChange(AppearancePropIds.Appearances);
			return index;
		}

		public void Remove(AppearanceBase appearance)
		{
			appearance.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
			this.InternalRemove(appearance);
			this.NotifyPropChange(AppearancePropIds.Appearances);
		}

		/// <summary>Adds copies of the other collection's appearances.</summary>
		public void CloneAndAppendContents(AppearancesCollection source)
		{
			if (source == null)
				return;
			for (int i = 0; i < source.Count; i++)
				this.Add((AppearanceBase)source[i].Clone());
		}

		public void Clear()
		{
			for (int i = 0; i < this.Count; i++)
				((AppearanceBase)this.GetItem(i)).SubObjectPropChanged -= this.SubObjectPropChangeHandler;
			this.InternalClear();
			this.NotifyPropChange(AppearancePropIds.Appearances);
		}

		protected override void OnSubObjectPropChanged(PropChangeInfo propChange)
		{
			this.NotifyPropChange(AppearancePropIds.Appearance, propChange);
		}

		[OnDeserialized]
		private void OnAppearancesDeserialized(StreamingContext context)
		{
			for (int i = 0; i < this.Count; i++)
				this[i].SubObjectPropChanged += this.SubObjectPropChangeHandler;
		}
	}

	/// <summary>Holds an owner's appearance: made on first use, or shared from the collection by key.</summary>
	[Serializable]
	public partial class AppearanceHolder : SubObjectBase, ISerializable
	{
		private AppearanceBase appearance;
		private string appearanceKey;
		[NonSerialized]
		private AppearancesCollection collection;

		public AppearanceHolder() { }

		protected AppearanceHolder(SerializationInfo info, StreamingContext context)
		{
			foreach (SerializationEntry entry in info)
			{
				switch (entry.Name)
				{
					case "Appearance": this.appearance = entry.Value as AppearanceBase; break;
					case "Key": this.appearanceKey = entry.Value as string; break;
					case "Tag": this.DeserializeTag(entry); break;
				}
			}
		}

		[OnDeserialized]
		private void OnHolderDeserialized(StreamingContext context)
		{
			if (this.appearance != null)
				this.appearance.SubObjectPropChanged += this.SubObjectPropChangeHandler;
		}

		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			if (this.appearanceKey != null)
				info.AddValue("Key", this.appearanceKey);
			else if (this.appearance != null && this.appearance.ShouldSerialize())
				info.AddValue("Appearance", this.appearance);
			this.SerializeTag(info);
		}

		/// <summary>The collection shared appearances are looked up in.</summary>
		public AppearancesCollection Collection
		{
			get { return this.collection; }
			set { this.collection = value; }
		}

		public bool HasAppearance
		{
			get { return this.appearance != null || (this.appearanceKey != null && this.collection != null && this.collection.Exists(this.appearanceKey)); }
		}

		public AppearanceBase Appearance
		{
			get
			{
				if (this.appearance == null && this.appearanceKey != null && this.collection != null && this.collection.Exists(this.appearanceKey))
					this.Appearance = this.collection[this.appearanceKey];
				if (this.appearance == null)
					this.Appearance = new Appearance();
				return this.appearance;
			}
			set
			{
				if (this.appearance == value)
					return;
				if (this.appearance != null)
					this.appearance.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				this.appearance = value;
				this.appearanceKey = value != null && this.collection != null && this.collection.Contains(value) ? value.Key : null;
				if (this.appearance != null)
					this.appearance.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				this.NotifyPropChange(AppearancePropIds.Appearance);
			}
		}

		/// <summary>The appearance object itself (what a change's Source is).</summary>
		public AppearanceBase RootAppearance { get { return this.appearance; } }

		protected override void OnSubObjectPropChanged(PropChangeInfo propChange)
		{
			this.NotifyPropChange(AppearancePropIds.Appearance, propChange);
		}

		public bool ShouldSerialize()
		{
			return this.appearanceKey != null || (this.appearance != null && this.appearance.ShouldSerialize());
		}

		public void Reset()
		{
			if (this.appearance != null)
				this.appearance.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
			this.appearance = null;
			this.appearanceKey = null;
			this.NotifyPropChange(AppearancePropIds.Appearance);
		}

		public void InitializeFrom(AppearanceHolder source)
		{
			this.Reset();
			if (source == null)
				return;
			if (source.appearanceKey != null)
				this.appearanceKey = source.appearanceKey;
			else if (source.appearance != null)
				this.Appearance = (AppearanceBase)source.appearance.Clone();
		}

		public AppearanceHolder Clone()
		{
			AppearanceHolder copy = new AppearanceHolder();
			copy.collection = this.collection;
			copy.InitializeFrom(this);
			return copy;
		}
	}
}
