using SDL2;

namespace Microsoft.Xna.Framework.Input
{
	public enum ButtonState
	{
		Released,
		Pressed
	}

	/// <summary>
	/// The mouse as the game's SDL events last left it.
	/// </summary>
	public struct MouseState
	{
		/// <summary>
		/// Horizontal position in the window's client area, in pixels.
		/// </summary>
		public int X
		{
			get;
			internal set;
		}

		public int Y
		{
			get;
			internal set;
		}

		public ButtonState LeftButton
		{
			get;
			internal set;
		}

		/// <summary>
		/// The wheel's travel since the game started, 120 to a notch, up positive.
		/// </summary>
		public int ScrollWheelValue
		{
			get;
			internal set;
		}
	}

	public static class Mouse
	{
		private static MouseState state;

		public static MouseState GetState()
		{
			return state;
		}

		/// <summary>
		/// Applies a mouse event to the state; true when it was a left button press or release.
		/// </summary>
		internal static bool HandleEvent(SDL.SDL_Event evt)
		{
			switch (evt.type)
			{
				case SDL.SDL_EventType.SDL_MOUSEMOTION:
					state.X = evt.motion.x;
					state.Y = evt.motion.y;
					break;
				case SDL.SDL_EventType.SDL_MOUSEWHEEL:
					state.ScrollWheelValue += evt.wheel.y * 120;
					break;
				case SDL.SDL_EventType.SDL_MOUSEBUTTONDOWN:
				case SDL.SDL_EventType.SDL_MOUSEBUTTONUP:
					state.X = evt.button.x;
					state.Y = evt.button.y;
					if (evt.button.button == SDL.SDL_BUTTON_LEFT)
					{
						state.LeftButton = evt.type == SDL.SDL_EventType.SDL_MOUSEBUTTONDOWN ? ButtonState.Pressed : ButtonState.Released;
						return true;
					}
					break;
			}
			return false;
		}
	}
}
