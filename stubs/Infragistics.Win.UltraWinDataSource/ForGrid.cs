// Stand-in for the control suite's data source library (Infragistics.Win.UltraWinDataSource): the
// data column contract the grid asks a bound column's property descriptor for (only what the grid names).
namespace Infragistics.Win.UltraWinDataSource
{
	public partial interface IUltraDataColumn
	{
		bool AllowDBNull { get; }
	}
}
