/*
 * ContentManager fetches this service to get the device for Effects.
 */
using Microsoft.Xna.Framework.Graphics;

namespace Microsoft.Xna.Framework
{
	public interface IGraphicsDeviceService
	{
		GraphicsDevice GraphicsDevice
		{
			get;
		}
	}
}
