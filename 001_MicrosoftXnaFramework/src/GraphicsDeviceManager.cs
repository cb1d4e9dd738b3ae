using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework.Graphics;

using SDL2;

namespace Microsoft.Xna.Framework
{
    /// <summary>
	/// Responsible for configuring and creating a graphics device.
	/// </summary>
	/// <remarks>
	/// The IGraphicsDeviceService interface is implemented by the GraphicsDeviceManager
	/// class.
	/// </remarks>
	public partial class GraphicsDeviceManager : IGraphicsDeviceService, IDisposable, IGraphicsDeviceManager
	{
		#region Public Static Fields

		public static readonly int DefaultBackBufferWidth;

		public static readonly int DefaultBackBufferHeight;

		#endregion

		#region Private Fields

		private Game game;

		private GraphicsDevice device;

		#endregion

		#region Public Constructors

		static GraphicsDeviceManager()
		{
			DefaultBackBufferWidth = 800;
			DefaultBackBufferHeight = 480;
		}

		/// <summary>
		/// Registers itself in game.Services as IGraphicsDeviceService and IGraphicsDeviceManager
		/// and follows the window's size.
		/// </summary>
		public GraphicsDeviceManager(Game game)
		{
			this.game = game;
			PreferredBackBufferWidth = DefaultBackBufferWidth;
			PreferredBackBufferHeight = DefaultBackBufferHeight;
			PreferredDepthStencilFormat = DepthFormat.Depth24;
			SynchronizeWithVerticalRetrace = true;
			game.Services.AddService(typeof(IGraphicsDeviceService), this);
			game.Services.AddService(typeof(IGraphicsDeviceManager), this);
			game.Window.ClientSizeChanged += ClientSizeChanged;
			game.Window.OrientationChanged += OrientationChanged;
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets the graphics profile supported by the current graphics device.
		/// </summary>
		public GraphicsProfile GraphicsProfile
		{
			get;
			set;
		}

		/// <summary>
		/// Gets the graphics device.
		/// </summary>
		public GraphicsDevice GraphicsDevice
		{
			get
			{
				return device;
			}
		}

		/// <summary>
		/// Determines whether or not the device is running full screen.
		/// </summary>
		public bool IsFullScreen
		{
			get;
			set;
		}

		/// <summary>
		/// Determines whether full-scene multisampling is to be performed.
		/// </summary>
		public bool PreferMultiSampling
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the back buffer format.
		/// </summary>
		public SurfaceFormat PreferredBackBufferFormat
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the height of the drawable area of the window.
		/// </summary>
		public int PreferredBackBufferHeight
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the width of the drawable area of the window.
		/// </summary>
		public int PreferredBackBufferWidth
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the depth and stencil format.
		/// </summary>
		public DepthFormat PreferredDepthStencilFormat
		{
			get;
			set;
		}

		/// <summary>
		/// Determines whether to synchronize with the vertical retrace.
		/// </summary>
		public bool SynchronizeWithVerticalRetrace
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the target rotation of the display contents.
		/// </summary>
		/// <remarks>Set this on the desktop to force a rotation on the window.</remarks>
		public DisplayOrientation SupportedOrientations
		{
			get;
			set;
		}

		#endregion

		#region Public Events

		public event EventHandler<EventArgs> Disposed;

		public event EventHandler<EventArgs> DeviceCreated;

		public event EventHandler<EventArgs> DeviceDisposing;

		public event EventHandler<EventArgs> DeviceReset;

		public event EventHandler<EventArgs> DeviceResetting;

		public event EventHandler<PreparingDeviceSettingsEventArgs> PreparingDeviceSettings;

		#endregion

		#region Protected Methods

		/// <summary>
		/// Each On method raises its event only when handlers exist, passing sender and args
		/// through unchanged.
		/// </summary>
		protected virtual void OnDeviceCreated(object sender, EventArgs args)
		{
			if (DeviceCreated != null)
			{
				DeviceCreated(sender, args);
			}
		}
		protected virtual void OnDeviceDisposing(object sender, EventArgs args)
		{
			if (DeviceDisposing != null)
			{
				DeviceDisposing(sender, args);
			}
		}

		protected virtual void OnDeviceReset(object sender, EventArgs args)
		{
			if (DeviceReset != null)
			{
				DeviceReset(sender, args);
			}
		}

		protected virtual void OnDeviceResetting(object sender, EventArgs args)
		{
			if (DeviceResetting != null)
			{
				DeviceResetting(sender, args);
			}
		}

		protected virtual void OnPreparingDeviceSettings(object sender, PreparingDeviceSettingsEventArgs args)
		{
			if (PreparingDeviceSettings != null)
			{
				PreparingDeviceSettings(sender, args);
			}
		}

		protected virtual bool CanResetDevice(GraphicsDeviceInformation newDeviceInfo)
		{
			// By default every new device setting is treated as resettable.
			return true;
		}

		protected virtual GraphicsDeviceInformation FindBestDevice(bool anySuitableDevice)
		{
			return new GraphicsDeviceInformation();
		}

		protected virtual void RankDevices(List<GraphicsDeviceInformation> foundDevices)
		{

		}

		#endregion

		#region IDisposable Methods

		/// <summary>
		/// Releases unmanaged and - optionally - managed resources
		/// </summary>
		/// <param name="disposing">
		/// <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.
		/// </param>
		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				// The device is disposed and cleared before DeviceDisposing is raised, so handlers
				// see GraphicsDevice as null. The event fires only when a device existed. A second
				// call finds no device and skips this block.
				if (device != null)
				{
					device.Dispose();
					device = null;
					OnDeviceDisposing(this, EventArgs.Empty);
				}
				// The window handlers are removed whether or not a device existed. Removing a
				// handler that was never added has no effect.
				game.Window.ClientSizeChanged -= ClientSizeChanged;
				game.Window.OrientationChanged -= OrientationChanged;
			}
		}

		void IDisposable.Dispose()
		{
			// This can only be reached through an IDisposable reference.
			Dispose(true);
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Applies any pending property changes, resetting the graphics device as required.
		/// </summary>
		/// <remarks>Any code altering a property of the GraphicsDeviceManager should call ApplyChanges to guarantee settings are applied.</remarks>
		public void ApplyChanges()
		{
			OnDeviceResetting(this, EventArgs.Empty);
			PresentationParameters presentationParameters = PreferredPresentationParameters();
			ApplyToWindow(presentationParameters);
			device.Reset(presentationParameters);
			OnDeviceReset(this, EventArgs.Empty);
		}

		/// <summary>
		/// Switches between full screen and windowed mode.
		/// </summary>
		public void ToggleFullScreen()
		{
			// The flag flips first, then ApplyChanges is responsible for applying the new mode to
			// the device.
			IsFullScreen = !IsFullScreen;
			ApplyChanges();
		}

		#endregion

		#region IGraphicsDeviceManager Methods

		/// <summary>
		/// PreparingDeviceSettings handlers may change the settings the device is then made from.
		/// </summary>
		void IGraphicsDeviceManager.CreateDevice()
		{
			GraphicsDeviceInformation information = new GraphicsDeviceInformation();
			information.Adapter = GraphicsAdapter.DefaultAdapter;
			information.GraphicsProfile = GraphicsProfile;
			information.PresentationParameters = PreferredPresentationParameters();
			OnPreparingDeviceSettings(this, new PreparingDeviceSettingsEventArgs(information));
			ApplyToWindow(information.PresentationParameters);
			device = new GraphicsDevice(information.Adapter, information.GraphicsProfile, information.PresentationParameters);
			OnDeviceCreated(this, EventArgs.Empty);
		}

		bool IGraphicsDeviceManager.BeginDraw()
		{
			// While the game is inactive, this sleeps for InactiveSleepTime and skips the draw.
			// Times under 1 ms never sleep and draw as usual. The cast truncates, so 2.7 ms sleeps
			// for 2 ms.
			if (game.IsActive == false && game.InactiveSleepTime.TotalMilliseconds >= 1d)
			{
				System.Threading.Thread.Sleep(
					(int) game.InactiveSleepTime.TotalMilliseconds
				);
				return false;
			}
			return true;
		}

		void IGraphicsDeviceManager.EndDraw()
		{
			device.Present();
		}

		#endregion

		#region Private Methods

		private PresentationParameters PreferredPresentationParameters()
		{
			PresentationParameters presentationParameters = new PresentationParameters();
			presentationParameters.BackBufferWidth = PreferredBackBufferWidth;
			presentationParameters.BackBufferHeight = PreferredBackBufferHeight;
			presentationParameters.BackBufferFormat = PreferredBackBufferFormat;
			presentationParameters.DepthStencilFormat = PreferredDepthStencilFormat;
			presentationParameters.IsFullScreen = IsFullScreen;
			presentationParameters.MultiSampleCount = PreferMultiSampling ? 4 : 0;
			presentationParameters.PresentationInterval = SynchronizeWithVerticalRetrace ? PresentInterval.One : PresentInterval.Immediate;
			presentationParameters.DeviceWindowHandle = game.Window.Handle;
			return presentationParameters;
		}

		/// <summary>
		/// Full screen covers the desktop; a window takes the back buffer's size.
		/// </summary>
		private void ApplyToWindow(PresentationParameters presentationParameters)
		{
			SDL.SDL_SetWindowFullscreen(
				presentationParameters.DeviceWindowHandle,
				presentationParameters.IsFullScreen ? SDL.SDL_WINDOW_FULLSCREEN_DESKTOP : 0
			);
			if (!presentationParameters.IsFullScreen)
			{
				SDL.SDL_SetWindowSize(
					presentationParameters.DeviceWindowHandle,
					presentationParameters.BackBufferWidth,
					presentationParameters.BackBufferHeight
				);
			}
		}

		/// <summary>
		/// The back buffer and the viewport take the window's new size.
		/// </summary>
		private void ClientSizeChanged(object sender, EventArgs args)
		{
			Rectangle bounds = game.Window.ClientBounds;
			PreferredBackBufferWidth = bounds.Width;
			PreferredBackBufferHeight = bounds.Height;
			ApplyChanges();
		}

		private void OrientationChanged(object sender, EventArgs args)
		{
		}

		#endregion
	}
}
