/*
 * Device profiles and presentation settings. PresentationParameters holds one value of each enum
 * here except GraphicsProfile.
 */
namespace Microsoft.Xna.Framework.Graphics
{
	public enum GraphicsProfile
	{
		Reach,
		HiDef
	}

	public enum SurfaceFormat
	{
		Color
	}

	public enum DepthFormat
	{
		None,
		Depth16,
		Depth24,
		Depth24Stencil8
	}

	public enum PresentInterval
	{
		Default,
		One,
		Two,
		Immediate
	}

	public enum RenderTargetUsage
	{
		DiscardContents,
		PreserveContents,
		PlatformContents
	}

	public enum PresentOptions
	{
		None
	}
}
