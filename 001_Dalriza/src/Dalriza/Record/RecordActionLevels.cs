namespace Dalriza.Record 
{
	/// <summary>
	/// The various levels of action that can happen on a record, used to indicate the level of change in the record.  Primarily used by the redline algorithms.
	/// </summary>
	public enum RecordActionLevels
	{
		/// <summary>
		/// Something changed that does not constitute a record update.  This usually indicates
		/// a presentation change that should not be considered an update, or something
		/// functional that also does not constitute an update.
		/// </summary>
		NonUpdateRecordChange = 0,

		/// <summary>
		/// Something changed that constitutes a record update but does *not* change the
		/// record structure.
		/// </summary>
		UpdateRecordChange = 10,

		/// <summary>
		/// Something changed that constitutes both a record update and a record structure
		/// change.
		/// </summary>
		StructuralRecordChange = 100
	}
}
