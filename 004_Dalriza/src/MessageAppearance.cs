using System;

/// <summary>
/// The appearance of a value lane and its line.
/// </summary>
[Serializable]
public class MessageAppearance : ElementData.ElementAppearance
{
}
