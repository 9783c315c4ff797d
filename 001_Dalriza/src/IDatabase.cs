/// <summary>
/// The database that record tables belong to: it names the strategy that reads and makes records.
/// </summary>
public interface IDatabase
{
	DatabaseStrategy Strategy { get; }

	/// <summary>Marks the database as changed (to be saved).</summary>
	void SetDirty();
}
