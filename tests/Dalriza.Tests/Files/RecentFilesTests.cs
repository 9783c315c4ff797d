using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using SequenceDiagramEditor;
using Xunit;

namespace Dalriza.Tests.Files
{
	/// <summary>
	/// A saved model goes to the recent files, the list is kept in the settings from one run to
	/// the next, and the recent files dialog opens it.
	/// </summary>
	public class RecentFilesTests : IDisposable
	{
		private readonly string m_folder = Path.Combine(Path.GetTempPath(), "dalriza-recent-" + Guid.NewGuid().ToString("N"));
		private readonly string m_keyPath = @"Software\Dalriza\Tests\" + Guid.NewGuid().ToString("N");
		private readonly string m_savedKeyPath = ErrorReporter.RegistryKeyPath;

		public RecentFilesTests()
		{
			Directory.CreateDirectory(m_folder);
			ErrorReporter.RegistryKeyPath = m_keyPath;
		}

		public void Dispose()
		{
			ErrorReporter.RegistryKeyPath = m_savedKeyPath;
			Registry.CurrentUser.DeleteSubKeyTree(m_keyPath, false);
			Directory.Delete(m_folder, true);
		}

		private static void Call(object target, string method)
		{
			target.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, null);
		}

		[Fact]
		public void ASavedModelIsKeptInTheRecentFilesAndTheDialogOpensIt()
		{
			string path = Path.Combine(m_folder, "orders.sdx");
			ApplicationController first = new ApplicationController();
			Call(first, "ConfigureApplicationStateFromRegistry");
			Call(first, "RunCustomCheck");
			DiagramModel model = new DiagramModel();
			model.ChildNodes[0].Name = "Ordering";
			first.SaveModelToFile(model, path);
			Assert.Equal(path, first.FileMRUList.GetItem(0).GetValue());
			Call(first, "SaveApplicationStateToRegistry");

			// The next run reads the list back from the settings.
			ApplicationController next = new ApplicationController();
			Call(next, "ConfigureApplicationStateFromRegistry");
			Assert.Equal(1, next.FileMRUList.Count);
			Assert.Equal(path, next.FileMRUList.GetItem(0).GetValue());

			// The dialog lists it, and opening it reads the model into a new window.
			using (RecentFilesDialog dialog = new RecentFilesDialog())
			{
				dialog.LoadRecentItems(next.FileMRUList, 0);
				typeof(RecentFilesDialog).GetMethod("OpenRecent_Click", BindingFlags.NonPublic | BindingFlags.Instance)
					.Invoke(dialog, new object[] {dialog, EventArgs.Empty});
				Assert.True(dialog.IsLocked);
			}
			foreach (Form form in new System.Collections.ArrayList(Application.OpenForms))
			{
				if (form is ModelEditorFormBase)
				{
					form.Close();
					form.Dispose();
				}
			}
		}

		/// <summary>
		/// Runs the program; at the start dialog (if it shows) notes whether its "open the most
		/// recent at start" box came ticked, ticks it and cancels. Gives the name of the first
		/// node of the model the main window opened with.
		/// </summary>
		private static string RunAndReadTheOpenedModel(out bool? boxShownTicked)
		{
			string opened = null;
			bool? shown = null;
			EventHandler step = delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					RecentFilesDialog dialog = form as RecentFilesDialog;
					if ((dialog != null) && dialog.Visible)
					{
						foreach (Control control in dialog.Controls)
						{
							if (control is CheckBox)
							{
								shown = ((CheckBox)control).Checked;
								((CheckBox)control).Checked = true;
							}
						}
						dialog.CancelButton.PerformClick();
						return;
					}

					DiagramEditorForm window = form as DiagramEditorForm;
					if ((window != null) && window.Visible)
					{
						opened = window.ModelObject.ChildNodes[0].Name;
						window.Close();
						return;
					}
				}
			};
			Dalriza.Tests.Shell.ProgramDriver.Run(step);
			boxShownTicked = shown;
			return opened;
		}

		[Fact]
		public void TickedAtTheStartDialogLaterStartsOpenTheMostRecentFileAndSkipOneThatIsGone()
		{
			string path = Path.Combine(m_folder, "orders.sdx");
			ApplicationController first = new ApplicationController();
			Call(first, "ConfigureApplicationStateFromRegistry");
			Call(first, "RunCustomCheck");
			DiagramModel model = new DiagramModel();
			model.ChildNodes[0].Name = "Ordering";
			first.SaveModelToFile(model, path);
			Call(first, "SaveApplicationStateToRegistry");
			TheRegistryDataManager settings = new TheRegistryDataManager(m_keyPath);
			settings.SetValue("LineSize", 1);
			bool? box;

			Assert.Equal("Ordering", RunAndReadTheOpenedModel(out box));
			Assert.Equal(false, box);

			// The next start opens it without the dialog; shown again, the dialog keeps the box ticked.
			Assert.Equal("Ordering", RunAndReadTheOpenedModel(out box));
			Assert.Null(box);
			settings.SetValue("ShowStartupDialog", true);
			Assert.Equal("Ordering", RunAndReadTheOpenedModel(out box));
			Assert.Equal(true, box);

			File.Delete(path);
			Assert.Equal(new DiagramModel().ChildNodes[0].Name, RunAndReadTheOpenedModel(out box));
			Assert.Null(box);
		}
	}
}
