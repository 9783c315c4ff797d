using System;
using Dalriza.Model.Persistence;

/// <summary>
/// An instance of this class may be attached as a custom attribute to a class that is to be stored in descriptor-based fashion.
/// </summary>
[AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct, AllowMultiple = true)]
public class PersistentTypeAttribute : Attribute
{
	private StructureDescriptorId descriptorId;
	private StoreStructureLayout layout;
	private bool isFrameworkType = false;
	private bool isRequired = false;

	/// <summary>
	/// Describes the stored layout of the type: its guid, the layout's version and its kind.
	/// </summary>
	public PersistentTypeAttribute(string guid, int version, StoreStructureLayout layout)
	{
		descriptorId = new StructureDescriptorId(new Guid(guid), version);
		this.layout = layout;
	}

	/// <summary>
	/// Gets and sets whether the type is flagged as a framework type.
	/// </summary>
	public bool IsFrameworkType
	{
		get{ return isFrameworkType; }
		set{ isFrameworkType = value; }
	}
	/// <summary>
	/// Guid+version number identifying this class.
	/// </summary>
	public StructureDescriptorId DescriptorId
	{
		get{ return descriptorId; }
		set{ descriptorId = value; }
	}
	/// <summary>
	/// Layout used by this type.
	/// </summary>
	public StoreStructureLayout Layout
	{
		get{ return layout; }
		set{ layout = value; }
	}
	/// <summary>
	/// Gets and sets whether the type is flagged as required.
	/// </summary>
	public bool IsRequired
	{
		get
		{ 
			return isRequired;
		}
		set
		{ 
			isRequired = value;
		} 
	}
}
