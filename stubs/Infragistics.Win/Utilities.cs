// Stand-in for the control suite's Windows Forms base library (Infragistics.Win): helper
// classes the grid calls (Utilities with a stable merge sort, XPThemes, the drop-down manager
// that shows a control in a drop-down window under an edit area, header styles).
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
	public enum HeaderStyle { Default = 0, Standard, XPThemed, WindowsXPCommand, WindowsVista }

	public static partial class Utilities
	{
		/// <summary>Sorts the list in place, stably (equal items keep their order).</summary>
		public static void SortMerge(IList list, IComparer comparer)
		{
			if (list == null || list.Count < 2)
				return;
			object[] items = new object[list.Count];
			list.CopyTo(items, 0);
			object[] work = new object[items.Length];
			MergeSort(items, work, 0, items.Length, comparer);
			for (int i = 0; i < items.Length; i++)
				list[i] = items[i];
		}

		public static void SortMerge(object[] array, IComparer comparer)
		{
			SortMerge((IList)array, comparer);
		}

		private static void MergeSort(object[] items, object[] work, int start, int end, IComparer comparer)
		{
			if (end - start < 2)
				return;
			int mid = (start + end) / 2;
			MergeSort(items, work, start, mid, comparer);
			MergeSort(items, work, mid, end, comparer);
			int i = start, j = mid, k = start;
			while (i < mid && j < end)
				work[k++] = comparer.Compare(items[j], items[i]) < 0 ? items[j++] : items[i++];
			while (i < mid)
				work[k++] = items[i++];
			while (j < end)
				work[k++] = items[j++];
			Array.Copy(work, start, items, start, end - start);
		}

		/// <summary>The inheritance attribute the designer gave the component.</summary>
		public static InheritanceAttribute GetInheritanceAttribute(IComponent component)
		{
			if (component == null)
				return InheritanceAttribute.NotInherited;
			AttributeCollection attributes = TypeDescriptor.GetAttributes(component);
			return (InheritanceAttribute)attributes[typeof(InheritanceAttribute)] ?? InheritanceAttribute.NotInherited;
		}

		public static Timer CreateTimer()
		{
			return new Timer();
		}

		/// <summary>True when the control is on the active form.</summary>
		public static bool IsControlOnActiveForm(Control control)
		{
			if (control == null)
				return false;
			Form form = control.FindForm();
			return form != null && (form == Form.ActiveForm || (form.MdiParent != null && form.MdiParent.ActiveMdiChild == form));
		}
	}

	/// <summary>Whether visual styles are on.</summary>
	public static partial class XPThemes
	{
		public static bool ThemesSupported { get { return Application.RenderWithVisualStyles; } }
		public static bool IsThemeActive { get { return Application.RenderWithVisualStyles; } }
		public static bool AppControlsThemeThemed { get { return Application.VisualStyleState != System.Windows.Forms.VisualStyles.VisualStyleState.NoneEnabled; } }
	}

	/// <summary>Shows a control in a drop-down window for an owner control, one drop-down per owner.</summary>
	public static partial class DropDownManager
	{
		/// <summary>
		/// The window a control drops down in: a borderless top-level window that takes neither the focus nor the
		/// keyboard from the owner's form, so typing goes on in the edit control; a mouse press outside it closes it.
		/// </summary>
		private sealed partial class DropDownForm : Control, IMessageFilter
		{
			public EventHandler CloseUpHandler;
			public event EventHandler Closed;

			protected override CreateParams CreateParams
			{
				get
				{
					const int WS_POPUP = unchecked((int)0x80000000), WS_VISIBLE = 0x10000000, WS_EX_TOOLWINDOW = 0x80, WS_EX_TOPMOST = 0x8;
					CreateParams cp = base.CreateParams;
					cp.Style = WS_POPUP | (cp.Style & WS_VISIBLE);
					cp.ExStyle |= WS_EX_TOOLWINDOW | WS_EX_TOPMOST;
					return cp;
				}
			}

			public void Close()
			{
				if (IsDisposed)
					return;
				Application.RemoveMessageFilter(this);
				Hide();
				if (Closed != null)
					Closed(this, EventArgs.Empty);
				Dispose();
			}

			public bool PreFilterMessage(ref Message m)
			{
				const int WM_LBUTTONDOWN = 0x201, WM_RBUTTONDOWN = 0x204, WM_MBUTTONDOWN = 0x207;
				if ((m.Msg == WM_LBUTTONDOWN || m.Msg == WM_RBUTTONDOWN || m.Msg == WM_MBUTTONDOWN) && !Bounds.Contains(Cursor.Position))
					Close();
				return false;
			}
		}

		private static readonly Hashtable dropDowns = new Hashtable();

		/// <summary>Drops the control down at the location (screen coordinates) with the size given.</summary>
		public static void DropDown(Control owner, Control dropDownControl, Control editControl, EventHandler closeUpHandler, Rectangle editAreaInScreenCoords, Size size, Point location, bool alignRight)
		{
			CloseDropDown(owner);
			DropDownForm form = new DropDownForm();
			form.CloseUpHandler = closeUpHandler;
			dropDownControl.Dock = DockStyle.Fill;
			form.Controls.Add(dropDownControl);
			form.Closed += delegate
			{
				dropDowns.Remove(owner);
				dropDownControl.Parent = null;
				if (form.CloseUpHandler != null)
					form.CloseUpHandler(owner, EventArgs.Empty);
			};
			dropDowns[owner] = form;
			Point at = alignRight ? new Point(location.X - size.Width, location.Y) : location;
			form.Bounds = new Rectangle(at, size);
			Application.AddMessageFilter(form);
			form.CreateControl();
		}

		public static bool IsDroppedDown(Control owner)
		{
			return owner != null && dropDowns.ContainsKey(owner);
		}

		public static void CloseDropDown(Control owner)
		{
			if (owner == null)
				return;
			DropDownForm form = dropDowns[owner] as DropDownForm;
			if (form != null)
				form.Close();
		}

		/// <summary>Where the owner's drop-down is on the screen; empty when none is down.</summary>
		public static Rectangle GetDropDownScreenRect(Control owner)
		{
			DropDownForm form = owner != null ? dropDowns[owner] as DropDownForm : null;
			return form != null ? form.Bounds : Rectangle.Empty;
		}
	}

	/// <summary>A control that hands out its main element.</summary>
	public partial interface IUltraControlElement
	{
		UIElement MainUIElement { get; }
	}

	/// <summary>Enumerates the items of a value list.</summary>
	public partial class ValueListItemEnumerator : Infragistics.Shared.DisposableObjectEnumeratorBase
	{
		public ValueListItemEnumerator(ValueListItemsCollection items) : base(items) { }

		public new ValueListItem Current { get { return (ValueListItem)base.Current; } }
	}

	public partial class ValueListItemsCollection
	{
		public new ValueListItemEnumerator GetEnumerator()
		{
			return new ValueListItemEnumerator(this);
		}
	}
}
