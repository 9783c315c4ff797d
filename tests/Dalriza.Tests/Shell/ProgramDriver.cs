using System;
using System.Collections;
using System.Windows.Forms;
using SequenceDiagramEditor;

namespace Dalriza.Tests.Shell
{
	/// <summary>
	/// Runs the program as Main does while a timer steps the test through its windows (a timer,
	/// not Application.Idle: a busy window keeps idle from coming). A run that does not end
	/// within the time limit has its windows closed, so a test fails instead of hanging.
	/// </summary>
	internal static class ProgramDriver
	{
		private const int TimeLimitTicks = 600;

		/// <summary>
		/// Settings under the key path (which the program then reads) that start it straight into a new model.
		/// </summary>
		public static void StartWithANewModel(string keyPath)
		{
			ErrorReporter.RegistryKeyPath = keyPath;
			TheRegistryDataManager settings = new TheRegistryDataManager(keyPath);
			settings.SetValue("LineSize", 1);
			settings.SetValue("SettingsInitialized", true);
			settings.SetValue("ShowStartupDialog", false);
			settings.SetValue("CreateNewModelOnStartup", true);
		}

		/// <summary>
		/// The menu item (at any depth) whose name is the key of its tool, or null.
		/// </summary>
		public static ToolStripMenuItem FindMenuItem(ToolStripItemCollection items, string key)
		{
			foreach (ToolStripItem item in items)
			{
				ToolStripMenuItem menuItem = item as ToolStripMenuItem;
				if (menuItem == null)
				{
					continue;
				}
				if (menuItem.Name == key)
				{
					return menuItem;
				}
				ToolStripMenuItem found = FindMenuItem(menuItem.DropDownItems, key);
				if (found != null)
				{
					return found;
				}
			}

			return null;
		}

		[System.Runtime.InteropServices.DllImport("libX11")]
		private static extern IntPtr XOpenDisplay(IntPtr name);
		[System.Runtime.InteropServices.DllImport("libX11")]
		private static extern IntPtr XDefaultRootWindow(IntPtr display);
		[System.Runtime.InteropServices.DllImport("libX11")]
		private static extern IntPtr XInternAtom(IntPtr display, string name, bool onlyIfExists);
		[System.Runtime.InteropServices.DllImport("libX11")]
		private static extern int XChangeProperty(IntPtr display, IntPtr window, IntPtr property, IntPtr type, int format, int mode, ref IntPtr data, int count);
		[System.Runtime.InteropServices.DllImport("libX11")]
		private static extern int XCloseDisplay(IntPtr display);

		/// <summary>
		/// Marks the form the active window as a window manager does (on the root window: Xvfb runs none, and
		/// Form.ActiveForm, which the command router's keys go by, reads it).
		/// </summary>
		public static void MarkActive(Form form)
		{
			IntPtr display = XOpenDisplay(IntPtr.Zero);
			IntPtr window = form.Handle;
			XChangeProperty(display, XDefaultRootWindow(display), XInternAtom(display, "_NET_ACTIVE_WINDOW", false), new IntPtr(33), 32, 0, ref window, 1);
			XCloseDisplay(display);
		}

		public static void Run(EventHandler step)
		{
			int ticks = 0;
			Timer timer = new Timer();
			timer.Interval = 50;
			timer.Tick += delegate(object sender, EventArgs e)
			{
				if (++ticks > TimeLimitTicks)
				{
					timer.Stop();
					foreach (Form form in new ArrayList(Application.OpenForms))
					{
						form.Close();
					}
					return;
				}
				step(sender, e);
			};

			timer.Start();
			try
			{
				new ApplicationController().Run();
			}
			finally
			{
				timer.Stop();
				timer.Dispose();
			}
		}

		/// <summary>Runs the program up to its main window, hands the window to act, closes it.</summary>
		public static void RunWithTheMainWindow(Action<DiagramEditorForm> act)
		{
			bool ran = false;
			Run(delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible && !ran)
					{
						ran = true;
						act(window);
						window.Close();
						return;
					}
				}
			});
			Xunit.Assert.True(ran);
		}

		/// <summary>
		/// Runs the program; once its window shows, runs the command on it later, so that the modal dialogs the command
		/// opens can be answered, then closes the window. Until then each step hands every other shown form to answer,
		/// which tells whether it answered it (the step then ends).
		/// </summary>
		public static void RunCommand(Action<DiagramEditorForm> command, Func<Form, bool> answer)
		{
			bool ran = false;
			Run(delegate
			{
				foreach (Form form in new ArrayList(Application.OpenForms))
				{
					if (!form.Visible)
					{
						continue;
					}
					if (answer(form))
					{
						return;
					}

					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && !ran)
					{
						ran = true;
						window.BeginInvoke(new MethodInvoker(delegate
						{
							command(window);
							window.Close();
						}));
						return;
					}
				}
			});
			Xunit.Assert.True(ran);
		}
	}
}
