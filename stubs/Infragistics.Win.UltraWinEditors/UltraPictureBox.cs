// Stands in for the control suite's picture box (Infragistics.Win.UltraWinEditors): a Windows Forms picture box.
namespace Infragistics.Win.UltraWinEditors
{
	public class UltraPictureBox : System.Windows.Forms.PictureBox
	{
	}
}
