using System;

namespace Dalriza.Command
{
	#region Delegate Actions
	[Serializable]
	public class DelegateCommandAction : ActionBase
	{
		public static readonly Guid cStoreID = new Guid(0x3c64c9e6, 0xc38c, 0x11d1, 0xa5, 0x7c, 0x35, 0x8b, 0xe4, 0x28, 0x13, 0x5b);
		private UndoHandler mUndoDelegate = null;
		private RedoHandler mRedoDelegate = null;

		public DelegateCommandAction(string name, UndoHandler undoDelegate, RedoHandler redoDelegate) : base(name)
		{
			mUndoDelegate = undoDelegate;
			mRedoDelegate = redoDelegate;
		}


		#region Inherited Members
		public override bool	CanUndo()
		{
			return mUndoDelegate != null;
		}

		public override bool	Undo()
		{
			return (CanUndo()) && mUndoDelegate();
			
		}

		public override bool	CanRedo()
		{
			return mRedoDelegate != null;

		}

		public override bool	Redo()
		{
			return (CanRedo()) && mRedoDelegate();
		}
		#endregion
	}

	#endregion
}
