using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Win.UltraWinEditors;

/// <summary>
/// Logo window shown for the diagram export.
/// </summary>
public partial class LogoForm : SideWindow.BaseForm
{
	private Infragistics.Win.UltraWinEditors.UltraPictureBox m_UltraPictureBox;
	/// <summary>
	/// Required designer variable.
	/// </summary>
	private System.ComponentModel.Container components = null;

	public LogoForm()
	{
		components = null;
		DrawingHelpers.Initialize();

		// This call is required by the Windows.Forms Designer.
		InitializeComponent();

        ResourceUtility.Assembly = this.GetType().Assembly;
	}

	#region Component Designer generated code
	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		if( disposing )
		{
			if (components != null) 
			{
				components.Dispose();
			}
		}
		base.Dispose( disposing );
	}
	#endregion
}
