using System;
using System.Windows.Forms;
using Microsoft.Win32;
using SequenceDiagramEditor;
using Xunit;

namespace Dalriza.Tests.Shell
{
	public class StartTests : IDisposable
	{
		private readonly string m_keyPath = @"Software\Dalriza\Tests\" + Guid.NewGuid().ToString("N");

		public StartTests()
		{
			ErrorReporter.RegistryKeyPath = m_keyPath;
		}

		public void Dispose()
		{
			Registry.CurrentUser.DeleteSubKeyTree(m_keyPath, false);
		}

		/// <summary>
		/// Runs the controller as Main does; answers the start dialog with the given button when it
		/// shows, looks at the main window once it is up (inspect) and closes it.
		/// </summary>
		private DiagramEditorForm RunUpToTheMainWindow(string startDialogButton, Action<DiagramEditorForm> inspect, out bool startDialogShown)
		{
			DiagramEditorForm window = null;
			bool dialogShown = false;
			EventHandler step = delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					if ((form is RecentFilesDialog) && form.Visible && !dialogShown)
					{
						dialogShown = true;
						foreach (Control control in form.Controls)
						{
							if ((control is Button) && (control.Text == startDialogButton))
							{
								((Button)control).PerformClick();
							}
						}
						return;
					}

					if ((form is DiagramEditorForm) && form.Visible && (window == null))
					{
						window = (DiagramEditorForm)form;
						inspect(window);
						window.Close();
						return;
					}
				}
			};

			ProgramDriver.Run(step);

			startDialogShown = dialogShown;
			return window;
		}

		[Fact]
		public void TheFirstStartOpensTheMainWindowWithANewModelAndEndsWhenItCloses()
		{
			bool startDialogShown;
			object model = null;
			object treeRoot = null;
			int views = 0;
			DiagramEditorForm window = RunUpToTheMainWindow("Cancel", delegate(DiagramEditorForm form)
			{
				model = form.ModelObject;
				treeRoot = form.ModelTreeView.Nodes[0].Tag;
				views = form.MdiChildren.Length;
			}, out startDialogShown);

			Assert.True(startDialogShown);
			Assert.NotNull(window);
			Assert.True(window.IsDisposed);
			Assert.IsType<DiagramModel>(model);
			Assert.Same(model, treeRoot);
			Assert.Equal(1, views);
			Assert.Equal(0, ApplicationController.Instance.ModelForms.Length);

			TheRegistryDataManager settings = new TheRegistryDataManager(m_keyPath);
			Assert.Equal(1, settings.GetIntValue("LineSize"));
			Assert.True(settings.GetBooleanValue("ShowStartupDialog"));
			Assert.True(settings.IsValidValue("FormLayout0"));
		}

		[Fact]
		public void ALaterStartCountsTheRunAndWithTheNewModelSettingSkipsTheStartDialog()
		{
			TheRegistryDataManager settings = new TheRegistryDataManager(m_keyPath);
			settings.SetValue("LineSize", 1);
			settings.SetValue("SettingsInitialized", true);
			settings.SetValue("ShowStartupDialog", false);
			settings.SetValue("CreateNewModelOnStartup", true);

			bool startDialogShown;
			DiagramEditorForm window = RunUpToTheMainWindow("Cancel", delegate(DiagramEditorForm form) { }, out startDialogShown);

			Assert.False(startDialogShown);
			Assert.NotNull(window);
			Assert.False(ApplicationController.Instance.IsFirstRun);
			Assert.Equal(2, settings.GetIntValue("LineSize"));
		}
	}
}
