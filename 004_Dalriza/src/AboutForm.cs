using System.ComponentModel;
using System.Windows.Forms;
using System.IO;

/// <summary>
/// About box of the diagram export.
/// </summary>
public partial class AboutForm : SideWindow.BaseForm
{
	private System.ComponentModel.Container components;

	public AboutForm()
	{
		components = null;
		DrawingHelpers.Initialize();

		// Required for Windows Form Designer support
		InitializeComponent();

        //
        // Set up information.
        //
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

	private void link1_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
	{
		try
		{
            ErrorReporter.Instance.LoadModelFromFile(Path.Combine(System.Windows.Forms.Application.StartupPath, StringDecoder.DecodeString("\t;7*6?)t)>)")),
                null, null);
		}
		catch 
		{
            DrawingHelpers.ShowSimpleError("Unable to open PDF4NET_Licensing_and_Terms_of_Use.txt  License not found.", "License not available");
		}
	}
}
