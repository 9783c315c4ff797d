using System;

/// <summary>
/// The appearance of a message or value line.
/// </summary>
[Serializable]
public class MessageAppearance : ElementBase.Appearance2
{
}
