/// <summary>
/// Ranks records by priority and ordinal (see RecordPriorityManager).
/// </summary>
public interface IRecordPriorityManager
{
	int GetPriority(DataRecord3 record);
	int GetOrdinal(DataRecord3 record);
	int GetOrdinalIndex(DataRecord3 record);
	bool IsCompleted(DataRecord3 record);
	bool IsRankPrioritized(DataRecord3 record);
	DataChangeSet SetPriority(DataRecord3 record, int value, bool execute);
	DataChangeSet SetOrdinal(DataRecord3 record, int value, bool execute);
}
