// Stands in for the control suite's editors (Infragistics.Win.UltraWinEditors): the text editor
// that the application's edit pages put their names and documentation in. Only what the pages
// call; a text box shows and takes the text.
namespace Infragistics.Win.UltraWinEditors
{
	public partial class UltraTextEditor : System.Windows.Forms.TextBox, System.ComponentModel.ISupportInitialize
	{
		// The designer code brackets its settings with these; a text box needs nothing done.
		public void BeginInit()
		{
		}

		public void EndInit()
		{
		}
	}
}
