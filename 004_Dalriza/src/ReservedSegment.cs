using System;
using System.Drawing;

using Dalriza;
using Dalriza.Diagram;
using Dalriza.SDB;
using Dalriza.SDB.Diagram;
using Dalriza.SDB.Requirements;
using Dalriza.SDB.Sequence;
using Dalriza.SDB.Structure;
using Dalriza.SDB.Styles;
using Dalriza.SDB.Use;
using Dalriza.SDB.Widgets;
using Dalriza.Tracing;

/// <summary>
///             A segment that reserves its duration on its lifeline.
///             </summary>
public class ReservedSegment : OperationShape {
	private OperationShape m_duplicateForReservation = null;

		// Constructor
		public ReservedSegment()
		{
			BoundingBox = new Rectangle(0, 0, -1, -1);
		}


		public override void Update(ModelUpdateEventType t)
		{
			m_duplicateForReservation = null;
			base.Update(t);
		}


		/// <summary>
		/// Perform segment reservation on this visual element.
		/// </summary>
		public override void PerformSegmentReservation()
		{
			if (lifeline != null && Element != null && ((FlowElementUI) this).ElementModel() != null)
			{
				int du;

				if (base.ElementModel == null || base.ElementModel.Duration.Value < 0d)
				{
					// No explicit duration: use the default lengths
					if (HasPrimaryFlag)
					{
						du = Diagram.PerformDUScaling(DefaultActiveLength, false);
					}
					else
					{
						du = Diagram.PerformDUScaling(DefaultPassiveLength, false);
					}
				}
				else
				{
					// Explicit duration
					du = Diagram.PerformDUScaling(base.ElementModel.Duration, false);
				}

				object segKey = SegmentReservationKey;

				if (segKey != null)
				{
					if (HasPrimaryFlag)
					{
						lifeline.Reserve(HasTertiaryFlag, true, segKey, this, du);
					}
					else
					{
						((FlowElementUI) this).ElementModel().Reserve(HasTertiaryFlag, true, segKey, segKey, du);
					}
				}
			}
		}

	/// <summary>
	/// Gets the caption element for this UI element
	/// </summary>
	public new TextCaption ElementModel
	{
		get
		{
			return (TextCaption) base.ElementModel;
		}
	}

		/// <summary>
		// Item type determines the derived instance.
		/// </summary>
		public override long ItemType
		{
			get { return 18; }
		}

	protected OperationShape GetDuplicateForReservation()
	{
		if (m_duplicateForReservation == null)
		{
			m_duplicateForReservation = ((FlowElementUI) this).ElementModel().Duplicate(this);
		}
		return m_duplicateForReservation;
	}

		protected override Object SegmentReservationKey
		{
			get
			{
				return GetDuplicateForReservation();
			}
		}
}
