using System;

/// <summary>
/// Finds the surrogate for a type; selectors form a chain.
/// </summary>
public interface ISurrogateSelector
{
	void ChainSelector(ISurrogateSelector selector);
	ISurrogateSelector GetNextSelector();
	ISerializationSurrogate GetSurrogate(Type type, out ISurrogateSelector selector);
	bool HasSurrogate(Type type);
}
