/// <summary>
/// Text caption that starts and terminates a block.
/// </summary>
[ElementKind(37)]
public class TextCaption : BlockStart, IBlockTerminator, IBlockSourceProvider
{
	/// <summary>
	/// Because this caption is an IBlockTerminator, JoinInnermostBlock skips it and FindStartBefore
	/// never returns it as a block start.
	/// </summary>
	public TextCaption()
	{
	}
	public TextCaption(string text)
	{
		Text = text;
	}

	/// <summary>
	/// Save and Restore add no state of their own beyond the base.
	/// </summary>
	public override void Save(Element2 serializer)
	{
		base.Save (serializer);
	}
	public override void Restore(Element2 serializer)
	{
		base.Restore (serializer);
	}

	public override string SerializationTypeString
	{
		get {return StringDecoder.DecodeString("\t?+/?49?\u001F6)?\u00186591\u001F6?7?4.");}	
	}

	public override string AppearanceKey
	{
		get {return StringDecoder.DecodeString("\u001F6)?\u00186591\u001B**?;(;49?");}
	}
}
