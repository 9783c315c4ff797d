/// <summary>
/// A window that shows what is selected in a master list (see MasterTreeBinder).
/// </summary>
public interface SelectionHost
{
	void SetSelectedMasterId(MasterSelection selection);
	void SetSelectedMasterId(MasterSelection selection, bool notify);
	void RestoreClientFocus();
}
