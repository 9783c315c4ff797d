namespace Dalriza.SD.Resources
{
	/// <summary>
	/// Names of the program's pages and controls.
	/// </summary>
	public static class Names
	{
		public static class Page
		{
			public const string SourceTargetUIPage = "SourceTargetUIPage";
		}
	}
}
