using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using SequenceDiagramEditor;
using Xunit;

namespace Dalriza.Tests.Find
{
	/// <summary>
	/// Error reports, the about box and help, as the program runs them.
	/// </summary>
	public class ErrorAboutHelpTests : IDisposable
	{
		private readonly string m_keyPath = @"Software\Dalriza\Tests\" + Guid.NewGuid().ToString("N");

		public ErrorAboutHelpTests()
		{
			ErrorReporter.RegistryKeyPath = m_keyPath;
		}

		public void Dispose()
		{
			Registry.CurrentUser.DeleteSubKeyTree(m_keyPath, false);
		}

		/// <summary>
		/// Runs the action; every dialog that shows meanwhile is recorded (with inspect) and closed.
		/// </summary>
		private static ArrayList CloseDialogs(Action action, Action<Form> inspect)
		{
			ArrayList dialogs = new ArrayList();
			EventHandler idle = delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					if (form.Visible && form.Modal && !dialogs.Contains(form))
					{
						dialogs.Add(form);
						if (inspect != null)
						{
							inspect(form);
						}
						form.Close();
						return;
					}
				}
			};
			Application.Idle += idle;
			try
			{
				action();
			}
			finally
			{
				Application.Idle -= idle;
			}
			return dialogs;
		}

		[Fact]
		public void AnUnhandledErrorInTheRunningProgramShowsTheErrorDialog()
		{
			Dalriza.Tests.Shell.ProgramDriver.StartWithANewModel(m_keyPath);

			ArrayList dialogs = new ArrayList();
			bool thrown = false;
			EventHandler step = delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					if ((form is ExceptionDialog) && form.Visible && !dialogs.Contains(form))
					{
						dialogs.Add(form);
						form.Close();
						return;
					}
				}
				foreach (Form form in Application.OpenForms)
				{
					if ((form is DiagramEditorForm) && form.Visible)
					{
						if (!thrown)
						{
							thrown = true;
							// what Windows Forms does with an error that no code of the program caught
							form.BeginInvoke(new MethodInvoker(delegate { Application.OnThreadException(new InvalidOperationException("an error of the program")); }));
						}
						else if (dialogs.Count > 0)
						{
							form.Close();
						}
						return;
					}
				}
			};
			Dalriza.Tests.Shell.ProgramDriver.Run(step);

			Assert.True(thrown);
			Assert.Equal(1, dialogs.Count);
		}

		[Fact]
		public void TheControllerShowsTheFirstErrorAndOnlyRecordsTheLaterOnes()
		{
			ApplicationController controller = new ApplicationController();
			ArrayList dialogs = CloseDialogs(delegate
			{
				controller.ReportError(new InvalidOperationException("first"), true);
				controller.ReportError(new InvalidOperationException("second"), true);
			}, null);

			Assert.Equal(1, dialogs.Count);
			Assert.IsType<ExceptionDialog>(dialogs[0]);
		}

		[Fact]
		public void AboutSaysTheCopyIsUnregistered()
		{
			ApplicationController controller = new ApplicationController();
			Assert.False(controller.IsRegistered());
			string notice = ResourceLookup.Get(Resources.Decode("\u001B85/.\u001E3;65=\u0005\u000F4(?=3).?(?>\u001639?4)?"), Resources.Decode("\u000F4(?=3).?(?>z)5<.-;(?z<5(z?,;6/;.354z*/(*5)?)z546#t"));
			string info = null;
			ArrayList dialogs = CloseDialogs(delegate { controller.ShowAbout(); }, delegate(Form form)
			{
				info = ((Label)form.GetType().GetField("m_infoLabel", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form)).Text;
			});

			Assert.Equal(1, dialogs.Count);
			Assert.IsType<AboutForm>(dialogs[0]);
			Assert.Contains(notice, info);
		}

		[Fact]
		public void TheLogoWindowIsItsPictureBox()
		{
			using (LogoForm logo = new LogoForm())
			{
				logo.Show();
				PictureBox picture = Assert.IsAssignableFrom<PictureBox>(Assert.Single(logo.Controls));
				Assert.Equal(logo.ClientRectangle, picture.Bounds);
			}
		}

		[Fact]
		public void HelpThatCannotBeOpenedIsReportedAsAnError()
		{
			ApplicationController controller = new ApplicationController();
			controller.ClientApplicationHelpPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
			ArrayList dialogs = CloseDialogs(delegate { controller.PrimaryHelpHandler(); }, null);

			Assert.Equal(1, dialogs.Count);
			Assert.IsType<ExceptionDialog>(dialogs[0]);
		}
	}
}
