/// <summary>
/// Find and replace: a node adds the matches of a search in it and in the nodes below it.
/// </summary>
public abstract partial class ModelNode
{
	/// <summary>
	/// Adds the query's matches in the node (when the search is for its kind) and in the nodes
	/// below it.
	/// </summary>
	public void Search(SearchQuery query)
	{
		if (query.IsInScope(this))
		{
			query.SearchNode(this);
		}
		foreach (ModelNode child in ChildNodes)
		{
			child.Search(query);
		}
	}
}
