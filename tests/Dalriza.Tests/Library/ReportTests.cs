using TXTextControl;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class ReportTests
	{
		private const string Start = "\u0001{";
		private const string End = "{\u0007";

		[Fact]
		public void TextControlReportProcessorFillsTheTemplatesFields()
		{
			using (TextControlReportProcessor processor = new TextControlReportProcessor())
			{
				processor.LoadTemplateFromString("Dear " + Start + "name" + End + ", see " + Start + "missing" + End + "you.");
				processor.Variables.SetString("name", "Ann Lee");
				processor.ProcessReport();

				string text;
				processor.TextControl.Save(out text, StringStreamType.PlainText);
				Assert.Equal("Dear Ann Lee, see you.", text);
			}
		}

		[Fact]
		public void ARichValueKeepsItsFormattingAndTheReportSavesAsRichText()
		{
			using (TextControlReportProcessor processor = new TextControlReportProcessor())
			{
				processor.LoadTemplateFromString("Sign: " + Start + "sig" + End);
				processor.Variables.SetField("sig", new ReportValue("{\\rtf1\\ansi{\\fonttbl{\\f0 Arial;}}\\f0\\b Bold\\b0}"));
				processor.ProcessReport();

				string rtf;
				processor.TextControl.Save(out rtf, StringStreamType.RichTextFormat);
				Assert.StartsWith("{\\rtf1", rtf);
				Assert.Matches(@"\\fs\d+\\b[^ ]* Bold", rtf);
				Assert.DoesNotContain("\\highlight", rtf);
				Assert.Contains("Sign: ", rtf);
			}
		}

		[Fact]
		public void SelectionFormatterCopiesTheFormattingOfOneSelectionToAnother()
		{
			using (TextControl control = new TextControl())
			{
				control.CreateControl();
				control.Text = "plain bold";
				control.Select(6, 4);
				control.Selection.Bold = true;
				control.Selection.ForeColor = System.Drawing.Color.Red;
				object snapshot = SelectionFormatter.Snapshot(control.Selection);

				control.Select(0, 5);
				Assert.False(control.Selection.Bold);
				SelectionFormatter.ApplyFormatting(control.Selection, snapshot);
				Assert.True(control.Selection.Bold);
				Assert.Equal(System.Drawing.Color.Red.ToArgb(), control.Selection.ForeColor.ToArgb());
			}
		}
	}
}
