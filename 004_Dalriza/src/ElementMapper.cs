/*
 * Looks up the diagram element paired with a given element, using a hash table. On a miss it
 * raises the not-found handlers with an event args object, and any handler may supply a
 * replacement through it. If none does and fallback is on, the input element itself is returned.
 * Replacements are only returned, never stored in the table.
 */
using System.Collections;

public class ElementMapper
{
	// ***** Private members *****
	private ElementMovedHandler directDelegate = null;
	private Hashtable indexToElement = new Hashtable();
	private bool addNonnull = false;
	// ***************************

	public ElementMapper()
	{
	}

	public ElementMapper(bool ifr_bAddNonnull)
	{
		addNonnull = ifr_bAddNonnull;
	}

	public virtual void Associate(DiagramElement ke_Index, DiagramElement ke_Matching)
	{
		// Overwrites any earlier match for the same key. Storing null makes later lookups treat
		// the key as unmatched.
		indexToElement[ke_Index] = ke_Matching;
	}

	public virtual DiagramElement GetMatchingElement(DiagramElement ke_Index)
	{
		DiagramElement ke_return = null;
		if(ke_Index != null)
		{
			ke_return = (DiagramElement)indexToElement[ke_Index];
			if(ke_return == null)
			{
				ElementNotFoundEventArgs ktpee = new ElementNotFoundEventArgs(ke_Index);
				OnMatchingElementNotFound(ktpee);
				ke_return = ktpee.Replacement;
				// For example, with fallback on and no handler setting a replacement, looking up
				// an unmapped element A returns A. With fallback off, it returns null.
				if(addNonnull && ke_return == null)
				{
					ke_return = ke_Index;
				}
			}
		}
		return ke_return;
	}

	public void AddMatchingElementNotFoundHandler(ElementMovedHandler value)
	{
		directDelegate = (ElementMovedHandler)
			System.Delegate.Combine(directDelegate, value);
	}

	public void RemoveMatchingElementNotFoundHandler(ElementMovedHandler value)
	{
		directDelegate = (ElementMovedHandler)
			System.Delegate.Remove(directDelegate, value);
	}

	protected virtual void OnMatchingElementNotFound(ElementNotFoundEventArgs ktpee)
	{
		// All combined handlers share one args object, so the last replacement set wins.
		if(directDelegate != null)
		{
			directDelegate(this, ktpee);
		}
	}

	public bool GetFallbackToInput()
	{
		return addNonnull;
	}

	public void SetFallbackToInput(bool value)
	{
		addNonnull = value;
	}
}

public class ElementNotFoundEventArgs : System.EventArgs
{
	private DiagramElement indexElement;
	private DiagramElement matchingElement = null;

	public ElementNotFoundEventArgs(DiagramElement ke_Index)
	{
		indexElement = ke_Index;
	}

	public DiagramElement OriginalElement
	{
		get{return indexElement;}
	}

	public DiagramElement Replacement
	{
		get{return matchingElement;}
	}

	public void SetReplacement(DiagramElement value)
	{
		matchingElement = value;
	}
}
