using SDL2;

namespace Microsoft.Xna.Framework.Graphics
{
	/// <summary>
	/// The display SDL reports as its first one.
	/// </summary>
	public class GraphicsAdapter
	{
		public static GraphicsAdapter DefaultAdapter
		{
			get;
		} = new GraphicsAdapter();

		/// <summary>
		/// The display's current mode, read from SDL on each call.
		/// </summary>
		public DisplayMode CurrentDisplayMode
		{
			get
			{
				SDL.SDL_DisplayMode mode;
				SDL.SDL_GetCurrentDisplayMode(0, out mode);
				return new DisplayMode(mode.w, mode.h);
			}
		}
	}
}
