/// <summary>
/// The state of a tool a command handler fills in: enabled, checked, text.
/// </summary>
public interface ICheckableControl
{
	bool Enabled { get; set; }
	bool Checked { get; set; }
	string Text { get; set; }
}
