/// <summary>
/// A fixed entry shown before the records of a master list (see MasterTreeBinder): a label and the id it stands for.
/// </summary>
public class RecordEntry
{
	private string label;
	private object id;

	public RecordEntry(string label, object id)
	{
		this.label = label;
		this.id = id;
	}

	public string Label
	{
		get { return label; }
	}

	public object Id
	{
		get { return id; }
	}
}
