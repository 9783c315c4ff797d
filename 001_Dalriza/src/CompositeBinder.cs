/*
 * Creates the object for a stored structure id by trying the chained before-binders, then the
 * subclass's CreateObjectImpl, then the after-binders, and returns the first non-null result or
 * null.
 */
using System.Collections;


public abstract class CompositeBinder : IObjectBinder
{
	public CompositeBinder()
	{

	}

	public virtual object CreateObject(StructureDescriptorId storeStructureId)
	{
		object obj = null;

		foreach(IObjectBinder binder in beforeBinders)
		{
			obj = binder.CreateObject(storeStructureId);
			if (obj != null)
				return obj;			
		}

		obj = CreateObjectImpl(storeStructureId);
		if (obj != null)
			return obj;			

		foreach(IObjectBinder binder in afterBinders)
		{
			obj = binder.CreateObject(storeStructureId);
			if (obj != null)
				return obj;			
		}

		return obj;
	}

	public virtual void ChainBinder(IObjectBinder binder, bool placeAfter)
	{
		// After-binders are inserted at the front, so the one chained after most recently runs
		// first; before-binders run in the order they were added.
		if (placeAfter)
			afterBinders.Insert(0,binder);
		else
			beforeBinders.Add(binder);
	}

	protected abstract object CreateObjectImpl(StructureDescriptorId storeStructureId);

	private ArrayList afterBinders = new ArrayList();
	private ArrayList beforeBinders = new ArrayList();
}
