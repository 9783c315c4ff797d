// Stands in for the control suite's shared base (Infragistics.Shared); the grid worktree owns it. The library part
// (001) imports the namespace and calls nothing in it; this part makes the namespace exist until that part lands.
namespace Infragistics.Shared
{
	public partial class SubObjectBase
	{
	}
}
