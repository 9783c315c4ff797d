/// <summary>
/// What is selected in a master list: the record type and the record id.
/// </summary>
public class MasterSelection
{
	private int recordType;
	private object recordId;

	public MasterSelection(int recordType, object recordId)
	{
		this.recordType = recordType;
		this.recordId = recordId;
	}

	public int RecordType
	{
		get { return recordType; }
	}

	public object RecordId
	{
		get { return recordId; }
	}
}
