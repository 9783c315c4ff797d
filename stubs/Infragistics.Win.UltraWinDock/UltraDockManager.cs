// Stand-in for the control suite's docking library (Infragistics.Win.UltraWinDock): the dock
// manager of the application's main window. It hosts each pane's control in a plain panel docked to
// a side of the form, with a splitter and a caption whose button closes the pane, and saves/restores the
// panes' sizes and visibility.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinDock
{
	public enum DockedLocation { DockedLeft, DockedRight, DockedTop, DockedBottom }

	public partial class UltraDockManager : Component
	{
		private Form m_hostControl;
		private ArrayList m_panes = new ArrayList();

		public UltraDockManager()
		{
		}

		public UltraDockManager(IContainer container)
		{
			if (container != null)
				container.Add(this);
		}

		/// <summary>The form whose sides the panes dock to.</summary>
		public Form HostControl
		{
			get { return m_hostControl; }
			set { m_hostControl = value; }
		}

		public DockableControlPane[] ControlPanes
		{
			get { return (DockableControlPane[])m_panes.ToArray(typeof(DockableControlPane)); }
		}

		/// <summary>Docks the control in a new pane on the given side of the host form.</summary>
		public DockableControlPane DockControl(Control control, string key, string text, DockedLocation location, int extent)
		{
			DockableControlPane pane = new DockableControlPane(key, text, control);
			DockStyle dock = location == DockedLocation.DockedLeft ? DockStyle.Left
				: location == DockedLocation.DockedRight ? DockStyle.Right
				: location == DockedLocation.DockedTop ? DockStyle.Top : DockStyle.Bottom;
			pane.Panel.Dock = dock;
			if (dock == DockStyle.Left || dock == DockStyle.Right)
				pane.Panel.Width = extent;
			else
				pane.Panel.Height = extent;
			Splitter splitter = new Splitter();
			splitter.Dock = dock;
			pane.Splitter = splitter;
			if (m_hostControl != null)
			{
				// Docked controls are laid out from the last added: add the splitter first so it
				// sits between the pane and the client area.
				m_hostControl.Controls.Add(splitter);
				m_hostControl.Controls.Add(pane.Panel);
			}
			m_panes.Add(pane);
			return pane;
		}

		/// <summary>Writes each pane's key, size and visibility, one pane a line.</summary>
		public void SaveAsXML(Stream stream)
		{
			StreamWriter writer = new StreamWriter(stream);
			foreach (DockableControlPane pane in m_panes)
				writer.WriteLine("{0}\t{1}\t{2}\t{3}", pane.Key, pane.Panel.Width, pane.Panel.Height, pane.Closed);
			writer.Flush();
		}

		/// <summary>Reads what SaveAsXML wrote; a pane missing from the data keeps its layout.</summary>
		public void LoadFromXML(Stream stream)
		{
			StreamReader reader = new StreamReader(stream);
			string line;
			while ((line = reader.ReadLine()) != null)
			{
				string[] parts = line.Split('\t');
				if (parts.Length != 4)
					throw new FormatException("Not a dock layout: " + line);
				foreach (DockableControlPane pane in m_panes)
				{
					if (pane.Key == parts[0])
					{
						pane.Panel.Size = new Size(int.Parse(parts[1]), int.Parse(parts[2]));
						pane.Closed = bool.Parse(parts[3]);
					}
				}
			}
		}
	}

	public partial class DockableControlPane
	{
		private string m_key;
		private Control m_control;
		private Panel m_panel = new Panel();
		private Label m_caption = new Label();
		private Splitter m_splitter;

		public DockableControlPane(string key, string text, Control control)
		{
			m_key = key;
			m_control = control;
			m_caption.Text = text;
			m_caption.Dock = DockStyle.Top;
			m_caption.Height = 20;
			m_caption.BackColor = SystemColors.ActiveCaption;
			m_caption.ForeColor = SystemColors.ActiveCaptionText;
			// The caption's close button closes the pane (showing it again is the application's).
			Button close = new Button();
			close.Text = "x";
			close.Dock = DockStyle.Right;
			close.Width = 20;
			close.Font = new Font(m_caption.Font.FontFamily, 7f);
			close.FlatStyle = FlatStyle.Flat;
			close.TabStop = false;
			close.Click += delegate { Closed = true; };
			m_caption.Controls.Add(close);
			control.Dock = DockStyle.Fill;
			m_panel.Controls.Add(control);
			m_panel.Controls.Add(m_caption);
		}

		public string Key
		{
			get { return m_key; }
		}

		public string Text
		{
			get { return m_caption.Text; }
			set { m_caption.Text = value; }
		}

		public Control Control
		{
			get { return m_control; }
		}

		internal Panel Panel
		{
			get { return m_panel; }
		}

		internal Splitter Splitter
		{
			get { return m_splitter; }
			set { m_splitter = value; }
		}

		public bool Closed
		{
			get { return !m_panel.Visible; }
			set
			{
				m_panel.Visible = !value;
				if (m_splitter != null)
					m_splitter.Visible = !value;
			}
		}
	}
}
