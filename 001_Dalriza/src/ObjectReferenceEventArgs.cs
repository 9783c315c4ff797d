/*
 * Event data carrying a view, a numeric object id and an argument object; any field the chosen
 * constructor does not set stays null or zero.
 */
using System;

public class ObjectReferenceEventArgs : System.EventArgs
{
		private IView view = null;
		private long objectId = 0L;
		private object args = null;

		public ObjectReferenceEventArgs() {}

		public ObjectReferenceEventArgs(IView actionDescriptor)
		{
			view = actionDescriptor;
		}

		public ObjectReferenceEventArgs(IView actionDescriptor, long updateSignature, object updateArgs)
		{
			view = actionDescriptor;
			objectId = updateSignature;
			args = updateArgs;
		}

		public IView GetView()
		{
			return view;
		}

		public long GetObjectId()
		{
			return objectId;
		}

		public object GetArgs()
		{
			return args;
		}
}
