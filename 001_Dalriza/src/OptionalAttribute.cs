using System;

/// <summary>
/// Marks a stored field that an older store may lack.
/// </summary>
[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
public class OptionalAttribute : Attribute
{
}
