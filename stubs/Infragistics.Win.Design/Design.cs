// Stand-in for the control suite's design-time library (Infragistics.Win.Design, with the
// shared design helpers of Infragistics.Shared and Infragistics.Win): property editors and
// converters the grid's properties name in their Editor/TypeConverter attributes. They edit
// through the framework's own editors.
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Infragistics.Win.Design
{
	/// <summary>Picks a data type from the usual system types.</summary>
	public partial class DataTypeUITypeEditor : UITypeEditorListBase
	{
		private static readonly Type[] Types =
		{
			typeof(string), typeof(bool), typeof(byte), typeof(char), typeof(DateTime), typeof(decimal), typeof(double),
			typeof(short), typeof(int), typeof(long), typeof(sbyte), typeof(float), typeof(ushort), typeof(uint), typeof(ulong),
			typeof(object), typeof(System.Drawing.Color), typeof(System.Drawing.Image), typeof(byte[]),
		};

		protected override object[] GetListItems(ITypeDescriptorContext context, IServiceProvider provider, object value, ref object currentEntry)
		{
			currentEntry = value;
			return (object[])Types.Clone();
		}
	}

	/// <summary>Edits a regular expression as text.</summary>
	public partial class RegexUITypeEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.None;
		}
	}
}

namespace Infragistics.Win
{
	/// <summary>A property editor that drops down a list of items to pick from.</summary>
	public abstract partial class UITypeEditorListBase : UITypeEditor
	{
		/// <summary>The items offered; currentEntry is the one standing for the current value.</summary>
		protected abstract object[] GetListItems(ITypeDescriptorContext context, IServiceProvider provider, object value, ref object currentEntry);

		/// <summary>The value the picked item stands for.</summary>
		protected virtual object ValidateEditItem(ITypeDescriptorContext context, IServiceProvider provider, object value, object selectedEntry)
		{
			return selectedEntry;
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.DropDown;
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			IWindowsFormsEditorService service = provider != null ? (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService)) : null;
			if (service == null)
				return value;
			object current = null;
			object[] items = this.GetListItems(context, provider, value, ref current);
			ListBox list = new ListBox();
			list.BorderStyle = BorderStyle.None;
			if (items != null)
				list.Items.AddRange(items);
			if (current != null)
				list.SelectedItem = current;
			list.Click += delegate { service.CloseDropDown(); };
			service.DropDownControl(list);
			if (list.SelectedItem == null || list.SelectedItem == current)
				return value;
			return this.ValidateEditItem(context, provider, value, list.SelectedItem);
		}
	}

	/// <summary>Edits an input mask as text.</summary>
	public partial class MaskUITypeEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.None;
		}
	}

	/// <summary>Converts an input mask to and from text.</summary>
	public partial class MaskTypeConverter : StringConverter { }
}

namespace Infragistics.Shared
{
	/// <summary>Edits a property of type Object as a value of one of the primitive types.</summary>
	public partial class PrimitiveTypeUITypeEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.None;
		}
	}

	/// <summary>Shows a value of a primitive type as text and reads it back (as text when it is not a number or date).</summary>
	public partial class PrimitiveTypeConverter : TypeConverter
	{
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
		}

		public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
		{
			string text = value as string;
			if (text == null)
				return base.ConvertFrom(context, culture, value);
			if (text.Length == 0)
				return null;
			long l;
			if (long.TryParse(text, System.Globalization.NumberStyles.Integer, culture, out l))
				return l >= int.MinValue && l <= int.MaxValue ? (object)(int)l : l;
			decimal d;
			if (decimal.TryParse(text, System.Globalization.NumberStyles.Number, culture, out d))
				return d;
			DateTime dt;
			if (DateTime.TryParse(text, culture, System.Globalization.DateTimeStyles.None, out dt))
				return dt;
			bool b;
			if (bool.TryParse(text, out b))
				return b;
			return text;
		}
	}

	/// <summary>Edits a flags enumeration as a list of check boxes.</summary>
	public partial class FlagsEnumUITypeEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.DropDown;
		}

		/// <summary>Checks (add) or unchecks the boxes of the enum members whose bits are all in bitsToCheck.</summary>
		protected virtual void UpdateCheckBoxes(Type enumType, CheckedListBox list, long bitsToCheck, bool add)
		{
			for (int i = 0; i < list.Items.Count; i++)
			{
				long bits = Convert.ToInt64(list.Items[i]);
				if (bits != 0 && (bits & bitsToCheck) == bits)
					list.SetItemChecked(i, add);
			}
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			IWindowsFormsEditorService service = provider != null ? (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService)) : null;
			if (service == null || value == null || !value.GetType().IsEnum)
				return value;
			Type enumType = value.GetType();
			CheckedListBox list = new CheckedListBox();
			list.CheckOnClick = true;
			foreach (object member in Enum.GetValues(enumType))
				list.Items.Add(member);
			this.UpdateCheckBoxes(enumType, list, Convert.ToInt64(value), true);
			service.DropDownControl(list);
			long result = 0;
			foreach (object item in list.CheckedItems)
				result |= Convert.ToInt64(item);
			return Enum.ToObject(enumType, result);
		}
	}

	/// <summary>Shows the product's about box at design time; here, nothing to show.</summary>
	public partial class AboutDialogEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.None;
		}
	}

	/// <summary>The designer of the suite's components: the framework's component designer.</summary>
	public partial class UltraComponentDesigner : ComponentDesigner { }

	/// <summary>The property grid of the suite's property pages.</summary>
	public partial class UltraPropPagePropertyGrid : PropertyGrid
	{
		private object component;

		/// <summary>Ties the grid to the component whose parts it shows.</summary>
		public void Initialize(object component)
		{
			this.component = component;
		}

		public object Component { get { return this.component; } }
	}
}
