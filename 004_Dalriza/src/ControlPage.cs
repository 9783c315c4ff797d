using System;
using System.ComponentModel;
using System.Windows.Forms;

public abstract class ControlPage : UserControl
{
	private IContainer components = null;
	protected string pageTitle = StringDecoder.DecodeString("");
	protected long position = -1L;

	public ControlPage()
	{
		InitializeComponent();
		this.Name = StringDecoder.DecodeString("\u001E?)3=4?(");
	}

	public ControlPage(string strName, long id)
	{
		InitializeComponent();
		this.Name = strName;
		SetPosition(id);
	}

	/// <summary>
	/// Returns the initial control on the form.
	/// </summary>
	public Control GetFirstTabStop()
	{
		return FindFirstTabStop(this);
	}

	/// <summary>
	/// Returns the last control on the form.
	/// </summary>
	public Control GetLastTabStop()
	{
		return FindLastTabStop(this);
	}
	
	/// <summary>
	/// Get the control with the lowest tab stop.
	/// </summary>
	public Control FindFirstTabStop(Control parent)
	{
		int lowestTab = Int32.MaxValue;
		Control firstControl = null;
		foreach(Control c in parent.Controls)
		{
			if (c.TabIndex < lowestTab)
			{
				if(c.TabStop)
				{
					lowestTab = c.TabIndex;
					firstControl = c;
				}
				else if(c.Controls.Count > 0)
				{
					Control nestControl = FindFirstTabStop(c);
					if (nestControl != null)
					{
						firstControl = nestControl;
						lowestTab = c.TabIndex;
					}
				}
			}
		}
		return firstControl;
	}

	/// <summary>
	/// Gets the control with the highest tab index.
	/// </summary>
	public Control FindLastTabStop(Control parent)
	{
		int highestTab = Int32.MinValue;
		Control tabControl = null;
		foreach(Control c in parent.Controls)
		{
			if (c.TabIndex > highestTab)
			{
				if(c.TabStop)
				{
					highestTab = c.TabIndex;
					tabControl = c;
				}
				else if(c.Controls.Count > 0)
				{
					Control nestControl = FindLastTabStop(c);
					if(nestControl != null)
					{
						tabControl = nestControl;
						highestTab = c.TabIndex;
					}
				}

			}
		}
		return tabControl;
	}
	
	/// <summary>
	/// Returns the name of the page for the UI.
	/// </summary>
	public virtual string PageName
	{
		get
		{
			return pageTitle;
		}
		set
		{
			pageTitle = value;
		}
	}


	public virtual void ResetPage()
	{
		
	}

	public virtual void LoadElementUI(LayoutElement pKey, long id)
	{
		
	}

	public virtual void SetActiveItem(long id, bool bForward)
	{
		
	}

	public long GetPosition()
	{
		return position;
	}

	public void SetPosition(long value)
	{
		position = value;
	}

	/// <summary>
	/// Gets an value indicating whether the ancestor of this object has the focus.
	/// </summary>
	public virtual bool AncestorContainsFocus
	{
		get
		{
			if (this.ContainsFocus == true)
				return true;

			Control ctl = this.Parent;

			while (ctl != null)
			{
				if (ctl is Form)
					break;
				if(ctl.ContainsFocus == true)
				{
					return true;
				}
				ctl = ctl.Parent;
			}

			return false;
		}
	}


	protected override void OnResize(EventArgs e)
	{
		base.OnResize(e);
		RecalcLayout();
	}

	protected override bool ProcessTabKey(bool fForward)
	{
		Control ctlFocus = this.ActiveControl;
		if(fForward == true && ctlFocus == GetLastTabStop())
			return false;
		if(fForward == false && ctlFocus == GetFirstTabStop())
			return false;
		return base.ProcessTabKey (fForward);
	}

	protected virtual void RecalcLayout()
	{
		
	}

	/// <summary>
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose( bool disposing )
	{
		if( disposing && components != null )
			components.Dispose();

		base.Dispose( disposing );
	}
	private void InitializeComponent()
	{
		this.components = new System.ComponentModel.Container();
	}

	/// <summary>
	/// Returns the offset of the label from the left side of the control.
	/// </summary>
	public abstract int GetFirstLabelOffset();
	/// <summary>
	/// Returns the offset of the left side of the control within the control.
	/// </summary>
	public abstract int GetFirstEditOffset();
	
	/// <summary>
	/// Returns the maximum TabIndex associated with the control.
	/// </summary>
	public abstract int GetLastTabIndex();
	
	/// <summary>
	/// When implemented in a derived class, returns the required height 
	/// of the control given its present width.
	/// </summary>
	public abstract int GetRequiredHeight(int width);

	public override string ToString()
	{
		return Name;
	}
}
