using System.Windows.Forms;
using TXTextControl;
using Xunit;

namespace Dalriza.Tests.Library
{
	public class AutoLinkEditorTests
	{
		private class TypingEditor : AutoLinkEditor
		{
			public void Type(string text)
			{
				foreach (char c in text)
				{
					OnKeyPress(new KeyPressEventArgs(c));
					Selection.Text = c.ToString();
				}
			}
		}

		[Fact]
		public void ATypedAddressBecomesALinkWhenTheWordEnds()
		{
			using (Form form = new Form())
			using (TypingEditor editor = new TypingEditor())
			{
				form.Controls.Add(editor);
				form.CreateControl();
				editor.CreateControl();
				editor.GetLinkPrefixes().Clear();
				editor.GetLinkPrefixes().Add("http://");

				editor.Type("see http://example.org/a ");
				Assert.Equal(1, editor.HypertextLinks.Count);
				foreach (HypertextLink link in editor.HypertextLinks)
				{
					Assert.Equal("http://example.org/a", link.Text);
					Assert.Equal(5, link.Start);
				}
				Assert.Equal("see http://example.org/a ", editor.Text);

				editor.Type("plain words ");
				Assert.Equal(1, editor.HypertextLinks.Count);
			}
		}
	}
}
