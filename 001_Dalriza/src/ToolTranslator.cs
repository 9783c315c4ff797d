using System;
using Infragistics.Shared;
using Infragistics.Win.UltraWinToolbars;

/// <summary>
/// Translates a toolbar tool into a command id by looking up the tool's key in the items type.
/// Handlers of the Cehandler event and derived classes may reject a tool before it is translated.
/// </summary>
public class ToolTranslator
{
	private CancelableToolEventHandler		mCancelableToolEventHandler = null;
	private Type							mItemsType = null;
	private bool							mStrictCommandsOnly = true;
	private bool							mRethrowErrors = false;

	public ToolTranslator(Type itemsType, bool strictCommandsOnly, bool rethrowErrors)
	{
		mItemsType			= itemsType;
		mStrictCommandsOnly	= strictCommandsOnly;
		mRethrowErrors		= rethrowErrors;
	}

	protected virtual bool TranslateTool(ToolBase t, out long o)
	{
		o = -1;
		// enable derived class inspection/rejection of tool
		CancelableToolEventArgs toolArgs = new CancelableToolEventArgs(t);
		toolArgs.Cancel = false;			
		OnProcessingTool(toolArgs);
		if(toolArgs.Cancel)
		{
			return false;
		}
		
		try 
		{
			object pObj = EnumValueParser.Parse(mItemsType, t.Key);
			o = (long) pObj;
			return true;
		}
		catch(Exception e)
		{
			if(mRethrowErrors)
			{
				throw e;
			}
		}
		return false;
	}


	public event CancelableToolEventHandler Cehandler
	{
		add	{ this.mCancelableToolEventHandler += value; }
		remove { this.mCancelableToolEventHandler -= value; }
	}

	protected virtual void OnProcessingTool(CancelableToolEventArgs args)
	{
		if(mCancelableToolEventHandler != null)
		{
			mCancelableToolEventHandler(this, args);
		}
		bool bAccepted = !args.Cancel;
		ProcessTool(args.Tool, ref bAccepted);
		args.Cancel = !bAccepted;
	}

	protected virtual void ProcessTool(ToolBase tb, ref bool accepted)
	{
		if(accepted)
		{
			// only tools with an immediate action are accepted
			if(tb is ButtonTool || tb is ListTool || tb is StateButtonTool)
			{
				accepted = true;
			}
			else
			{
				accepted = false;
				return;
			}
		}
		
	}


	// helper
	public CommandRouter.ToolVisitor	TranslateHandler
	{
		get { return new CommandRouter.ToolVisitor(this.TranslateTool); }
	}
	// properties
	public Type		ItemsType
	{
		get { return mItemsType; }
		set { mItemsType = value; }
	}
	public bool StrictCommandsOnly
	{
		get { return mStrictCommandsOnly; }
		set { mStrictCommandsOnly = value; }
	}
	public bool RethrowErrors
	{
		get { return mRethrowErrors; }
		set { mRethrowErrors = value; }
	}
}
