/*
 * Screen orientations that PresentationParameters.DisplayOrientation can name.
 */
namespace Microsoft.Xna.Framework
{
	public enum DisplayOrientation
	{
		Default,
		LandscapeLeft,
		LandscapeRight,
		Portrait
	}
}
