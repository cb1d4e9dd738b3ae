/*
 * A display's size in pixels, fixed at construction; GraphicsAdapter.CurrentDisplayMode returns
 * one.
 */
namespace Microsoft.Xna.Framework.Graphics
{
	public class DisplayMode
	{
		public int Width
		{
			get;
			private set;
		}

		public int Height
		{
			get;
			private set;
		}

		public DisplayMode(int width, int height)
		{
			Width = width;
			Height = height;
		}
	}
}
