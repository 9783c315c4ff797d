/*
 * Field attribute pairing a label name and optional category with a settable Value; HasName and
 * HasCategory treat null and zero-length strings alike as absent.
 */
using System;

[AttributeUsage ( AttributeTargets.Field , AllowMultiple = false )]
public class LabelAttribute2 : Attribute
{
	#region Accessor methods 

	public object Value 
	{
		get 
		{
			return itemValue;
		}
		set 
		{
			itemValue = value;
		}
	}
	public bool HasCategory 
	{
		get 
		{
			return category != null && category.Length > 0;
		}
	}
	public string Category 
	{
		get 
		{
			return category;
		}
		set 
		{
			category = value;
		}
	}
	public bool HasName 
	{
		get 
		{
			return name != null && name.Length > 0;
		}
	}
	/// <summary>
	/// When no name is present, Name returns Value.ToString(), so Value must be set before Name is
	/// read in that case.
	/// </summary>
	public string Name 
	{
		get 
		{
			if ( HasName )
			{
				return name;
			}
			else
			{
				return itemValue.ToString ( );
			}
		}
		set 
		{
			name = value;
		}
	}

	#endregion
	public LabelAttribute2 ( string name )
	{
		this.name = name;
	}
	public LabelAttribute2 ( string category , string name )
	{
		this.category = category;
		this.name = name;
	}

	private object itemValue;
	private string name;
	private string category;
}
