using System;

/// <summary>
/// Base of the appearance settings an element keeps and a diagram's styles complete
/// (IAppearanceResolver.ResolveAppearance).
/// </summary>
[Serializable]
public abstract class AppearanceSettings
{
	public abstract AppearanceSettings Clone();
}
