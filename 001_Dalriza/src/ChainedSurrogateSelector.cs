using System;

/// <summary>
/// Defines a base surrogate selector chain.
/// </summary>
public class ChainedSurrogateSelector : ISurrogateSelector
{
	private ISurrogateSelector next;
	private System.Collections.Hashtable surrogates = new System.Collections.Hashtable();

	/// <summary>
	/// Construct the root of a chain.
	/// </summary>
	public ChainedSurrogateSelector()
	{
	}

	/// <summary>
	/// Registers a surrogate for the given surrogate source type.
	/// </summary>
	/// <param name="oSurrogateSourceType"></param>
	/// <param name="oSurrogate"></param>
	public virtual void AddSurrogate(System.Type oSurrogateSourceType,ISerializationSurrogate oSurrogate)
	{
		surrogates[oSurrogateSourceType] = oSurrogate;
	}

	/// <summary>
	/// Remove the surrogate of the given type from this selector
	/// </summary>
	/// <param name="surrogateType"></param>
	public virtual void RemoveSurrogate(System.Type surrogateType)
	{
		surrogates.Remove(surrogateType);
	}

	/// <summary>
	/// Chains two objects
	/// </summary>
	/// <param name="iSurrogateSelector"></param>
	public virtual void ChainSelector(ISurrogateSelector iSurrogateSelector)
	{
		if (this == iSurrogateSelector)
			return;

		if (null != next)
		{
			ISurrogateSelector sss = this;
			ISurrogateSelector sssNext = sss.GetNextSelector();

			while (null != sssNext)
			{
				if (sss == iSurrogateSelector)
					return;

				sss = sssNext;
				sssNext = sss.GetNextSelector();
			}

			// chain the passed in selector to the last one in the chain.
			sss.ChainSelector(iSurrogateSelector);
		}
		else
		{
			next = iSurrogateSelector;
		}
	}

	/// <summary>
	/// Retrieve a surrogate selector from the chain
	/// </summary>
	/// <returns></returns>
	public virtual ISurrogateSelector GetNextSelector()
	{
		return next;
	}

	/// <summary>
	/// Retrieves a surrogate given a the type of the surrogate source.  In the case of duplicate types in the surrogate sources, the first selector will be returned.
	/// </summary>
	/// <param name="oSurrogateSourceType"></param>
	/// <param name="oSurrogateSelector"></param>
	/// <returns></returns>
	public virtual ISerializationSurrogate GetSurrogate(Type oSurrogateSourceType,out ISurrogateSelector oSurrogateSelector)
	{
		ISerializationSurrogate surrogate = (ISerializationSurrogate) surrogates[oSurrogateSourceType];

		if (surrogate != null)
		{
			oSurrogateSelector = this;
			return surrogate;
		}

		ISurrogateSelector nextSelector = GetNextSelector();
		if (nextSelector != null)
			return nextSelector.GetSurrogate(oSurrogateSourceType, out oSurrogateSelector);

		oSurrogateSelector = null;
		return null;
	}

	/// <summary>
	/// Returns true if any selector in the chain handles the given surrogate type.
	/// </summary>
	/// <param name="oSurrogateSurceType"></param>
	/// <returns></returns>
	public virtual bool HasSurrogate(Type oSurrogateSurceType)
	{
		//First see if this object can determine a surrogate to use...
		if (surrogates.ContainsKey(oSurrogateSurceType))
			return true;
		else
		{
			//See if the rest of the chain has the surrogate type...
			ISurrogateSelector px = GetNextSelector();
			return (null != px && px.HasSurrogate(oSurrogateSurceType));
		}
	}
}
