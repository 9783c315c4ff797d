using System;

/// <summary>
/// What a record shows in a grid cell as notifications (icons by guid; see GridControl.GetNotificationImage).
/// </summary>
public interface IRecordGridNotifier
{
	bool HasRecordGridCellNotifications { get; }
	Guid[] RecordGridCellNotifications { get; }
}
