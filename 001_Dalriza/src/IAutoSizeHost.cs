/// <summary>
/// A control that fits its width to its text up to the width it is given (see AutoSizeDropDownButton).
/// </summary>
public interface IAutoSizeHost
{
	void Spring(int toWidth);
}
