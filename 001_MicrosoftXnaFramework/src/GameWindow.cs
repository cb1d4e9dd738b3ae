using System;

using SDL2;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// The game's SDL window.
	/// </summary>
	public class GameWindow
	{
		#region Private Fields

		private bool allowUserResizing;

		private bool isBorderless;

		private int lastWidth;

		private int lastHeight;

		#endregion

		#region Public Properties

		public IntPtr Handle
		{
			get;
			private set;
		}

		public bool AllowUserResizing
		{
			get
			{
				return allowUserResizing;
			}
			set
			{
				allowUserResizing = value;
				SDL.SDL_SetWindowResizable(Handle, value ? SDL.SDL_bool.SDL_TRUE : SDL.SDL_bool.SDL_FALSE);
			}
		}

		public bool IsBorderlessEXT
		{
			get
			{
				return isBorderless;
			}
			set
			{
				isBorderless = value;
				SDL.SDL_SetWindowBordered(Handle, value ? SDL.SDL_bool.SDL_FALSE : SDL.SDL_bool.SDL_TRUE);
			}
		}

		/// <summary>
		/// The client area: its position on the screen and its size.
		/// </summary>
		public Rectangle ClientBounds
		{
			get
			{
				Rectangle bounds = new Rectangle();
				SDL.SDL_GetWindowPosition(Handle, out bounds.X, out bounds.Y);
				SDL.SDL_GetWindowSize(Handle, out bounds.Width, out bounds.Height);
				return bounds;
			}
		}

		#endregion

		#region Public Events

		public event EventHandler<EventArgs> ClientSizeChanged;

		/// <summary>
		/// A desktop window keeps its orientation, so this is never raised.
		/// </summary>
		public event EventHandler<EventArgs> OrientationChanged;

		#endregion

		#region Internal Constructors

		internal GameWindow(int width, int height)
		{
			Handle = SDL.SDL_CreateWindow(
				string.Empty,
				SDL.SDL_WINDOWPOS_CENTERED,
				SDL.SDL_WINDOWPOS_CENTERED,
				width,
				height,
				0
			);
			lastWidth = width;
			lastHeight = height;
		}

		#endregion

		#region Internal Methods

		/// <summary>
		/// Raises ClientSizeChanged once for each new size of the window. An event that brings no
		/// new size, or one left from another window, raises nothing.
		/// </summary>
		internal void OnSizeChanged()
		{
			Rectangle bounds = ClientBounds;
			if (bounds.Width == lastWidth && bounds.Height == lastHeight)
			{
				return;
			}
			lastWidth = bounds.Width;
			lastHeight = bounds.Height;
			if (ClientSizeChanged != null)
			{
				ClientSizeChanged(this, EventArgs.Empty);
			}
		}

		#endregion
	}
}
