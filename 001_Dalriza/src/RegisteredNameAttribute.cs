using System;

/// <summary>
/// Assigns a registration key to a model element type.
/// </summary>
[AttributeUsage(AttributeTargets.Class,AllowMultiple = false,Inherited = false)]
public sealed class RegisteredNameAttribute : System.Attribute
{
	/// <summary>
	/// An actual guid
	/// </summary>
	private string name = null;

	/// <summary>
	/// Scope level of the type...
	/// </summary>
	private int scope = 1;

	/// <summary>
	/// A local id to be resolved to a guid by a callback function from the application.
	/// </summary>
	private int localId = (-1);

	/// <summary>
	/// Construct a datatype attribute given a universal guid for the datatype
	/// class...
	/// </summary>
	/// <param name="guidLiteral"></param>
	public RegisteredNameAttribute(string guidLiteral)
	{
		name = guidLiteral;
	}

	/// <summary>
	/// Construct a datatype attribute given a universal guid and a scope...
	/// </summary>
	/// <param name="guidLiteral"></param>
	/// <param name="scope"></param>
	public RegisteredNameAttribute(string guidLiteral, int scope)
	{
		name = guidLiteral;
		this.scope = scope;
	}

	/// <summary>
	/// Construct a datatype attribute given a shared attribute local id in a layout document...
	/// </summary>
	/// <param name="iLocalId"></param>
	public RegisteredNameAttribute(int iLocalId)
	{
		localId = iLocalId;
	}

	/// <summary>
	/// Gets whether the attribute is a local dataType guid or a shared
	/// dataType guid to be resolved give an application controlled shared
	/// dataType converter...
	/// </summary>
	public bool IsLiteral
	{
		get
		{
			return (name != null);
		}
	}

	/// <summary>
	/// Gets the dataType of the object...
	/// </summary>
	public string Name
	{
		get
		{
			return name;
		}
	}

	/// <summary>
	/// Gets the association scope of the object
	/// </summary>
	public int Scope
	{
		get
		{
			return scope;
		}
	}

	/// <summary>
	/// Gets the local id of the object in the language...
	/// </summary>
	public int LocalId
	{
		get
		{
			return localId;
		}
	}
}
