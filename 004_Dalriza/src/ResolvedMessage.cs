using Dalriza.SDB;

/// <summary>
/// Message whose appearance is resolved from the shared appearance settings.
/// </summary>
[ElementKind(34)]
public class ResolvedMessage : MessageBase
{
	public ResolvedMessage()
	{
	}

	public override string SerializationTypeString
	{
		get
		{
			return StringDecoder.DecodeString("\t?+/?49?\u0019(?;.?\u0017?));=?");
		}
	}

	/// <summary>
	/// Resolves the end-point style from shared appearance settings; with no resolver, mv is left
	/// unchanged.
	/// </summary>
	protected override void ResolveSpecificMessageAppearance (MessageBase.EndPointStyle mv)
	{
		if (AppearanceResolver != null)
		{
			AppearanceResolver.ResolveAppearance(StringDecoder.DecodeString("\u0019(?;.?\u0017?));=?\u001B**?;(;49?"), mv);
		}
	}
}
