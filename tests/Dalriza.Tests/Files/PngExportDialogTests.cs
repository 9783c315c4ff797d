using System;
using System.Drawing.Printing;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace Dalriza.Tests.Files
{
	/// <summary>
	/// The image export dialog picks the model's diagrams and sets the export's options, as the
	/// window's Export to Images runs it.
	/// </summary>
	public class PngExportDialogTests
	{
		private static void Click(PngExportDialog dialog, string handler)
		{
			typeof(PngExportDialog).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance)
				.Invoke(dialog, new object[] {dialog, EventArgs.Empty});
		}

		[Fact]
		public void TheCheckedDiagramsAndTheDialogsMarginsGoToTheExport()
		{
			new SequenceDiagramEditor.ApplicationController();
			DiagramModel model = new DiagramModel();
			ActionItem first = (ActionItem)model.ChildNodes[0];
			ActionItem second = new ActionItem("Shipping");
			model.AddChildNode(second);

			using (PngExportDialog dialog = new PngExportDialog(model))
			{
				Click(dialog, "btnClearAll_Click");
				Click(dialog, "btnCheckAll_Click");
				Click(dialog, "btnSetFromSelection_Click");
				Assert.Equal(new object[] {first, second}, dialog.GetSelectedItems().ToArray());

				dialog.PageMargins = new Margins(50, 60, 70, 80);
				DiagramExporter exporter = new DiagramExporter(model);
				dialog.ApplyPrintOptions(exporter);
				Assert.Equal(new Margins(50, 60, 70, 80), exporter.GetPageMargins());
				Assert.False(exporter.GetIncludeTableOfContents());
				Assert.Equal(DefaultableBoolean.False, exporter.GetScaleOption());
			}
		}

		[Fact]
		public void TheToolTipsBoxShowsAndKeepsTheHideToolTipsPreferenceTheOtherWayRound()
		{
			new SequenceDiagramEditor.ApplicationController();
			Preferences saved = SettingsRegistry.GetPreferences();
			SettingsRegistry.SetPreferences(new Preferences());
			try
			{
				SettingsRegistry.GetPreferences().Set("Preferences.HideToolTips", true, true);
				using (PngExportDialog dialog = new PngExportDialog(new DiagramModel()))
				{
					CheckBox showToolTips = (CheckBox)typeof(PngExportDialog).GetField("chkShowToolTips", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(dialog);
					Assert.False(showToolTips.Checked);
					showToolTips.Checked = true;
					typeof(PngExportDialog).GetMethod("SavePreferences", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(dialog, null);
					Assert.False(SettingsRegistry.GetPreferences().GetBoolean("Preferences.HideToolTips"));
				}
			}
			finally
			{
				SettingsRegistry.SetPreferences(saved);
			}
		}
	}
}
