using System.Windows.Forms;

using System;

namespace Dalriza.Common.DDE
{
	/// <summary>Exception class for exceptions thrown by this component</summary>
	[Serializable]
	public class DDEException : ApplicationException,System.Runtime.Serialization.ISerializable
	{
		#region Methods

		/// <summary>Constructs a new DDE Exception instance</summary>
		public DDEException()
		{
		}
		/// <summary>Constructs a new DDE Exception instance</summary>
		/// <param name="message">The error message associated with the exception</param>
		public DDEException(string message) : base(message)
		{
		}
		
		/// <summary>Constructs a new DDE Exception instance</summary>
		/// <param name="message">The error message associated with the exception.</param>
		public DDEException(string message,Exception e) : base(message,e)
		{
		}

		/// <summary>Constructs a new DDE Exception instance</summary>
		/// <param name="application">The DDE application name associated with the exception</param>
		/// <param name="topic">The DDE topic associated with the exception</param>
		/// <param name="message">The error message associated with the exception</param>
		public DDEException(string application,string topic,string message) : base(message)
		{
			mApplication = application;
			mTopic = topic;
		}

		/// <summary>Constructs a new DDE Exception instance</summary>
		/// <param name="application">The DDE application name associated with the exception</param>
		/// <param name="topic">The DDE topic associated with the exception</param>
		/// <param name="message">The error message associated with the exception</param>
		/// <param name="e">The exception upon which this exception instance is based</param>
		public DDEException(string application,string topic,string message,Exception e) : base(message,e)
		{
			mApplication = application;
			mTopic = topic;
		}


		// Protected Methods (1)

		/// <summary>Constructs a new DDE Exception instance</summary>
		/// <param name="info">Serialization info class used when deserializing the exception</param>
		/// <param name="context">Serialization context object</param>
		protected DDEException(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context) : base(info,context)
		{
			mApplication = info.GetString(StringTable.a(";**639;.354"));
			mTopic = info.GetString(StringTable.a(".5*39"));
		}

		// Public Methods (3) 

		/// <summary>Standard implementation of the ISerializable interface</summary>
		public override void GetObjectData(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData(info,context);
			info.AddValue(StringTable.a(";**639;.354"),mApplication);
			info.AddValue(StringTable.a(".5*39"),mTopic);
		}

		/// <summary>Gets the DDE application name associated with the exception</summary>
		public string GetApplication()
		{
			return mApplication;
		}
		
		/// <summary>Gets the DDE topic associated with the exception</summary>
		public string GetTopic()
		{
			return mTopic;
		}
		
		#endregion Methods

		#region Properties (1)

		/// <summary>Message describing the exception</summary>
		/// <value>String</value>
		public override string Message
		{
			get
			{
				string am = string.Format("Application:{0};Topic:{1}",mApplication,mTopic);
				return (base.Message + Environment.NewLine +am);
			}
		}
		#endregion Properties

		#region Fields (2)

		private string mApplication;
		private string mTopic;

		#endregion Fields
	}
}
