using System;
using System.Diagnostics;

using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

using SDL2;

namespace Microsoft.Xna.Framework
{
	public class Game : IDisposable
	{
		#region Private Fields

		private Stopwatch clock = Stopwatch.StartNew();

		private TimeSpan previousTime;

		private TimeSpan accumulatedTime;

		private TimeSpan totalGameTime;

		private bool suppressDraw;

		#endregion

		#region Public Constructors

		/// <summary>
		/// Starts SDL's video and opens the window; the game starts active, since a desktop with
		/// no window manager never reports focus.
		/// </summary>
		public Game()
		{
			SDL.SDL_Init(SDL.SDL_INIT_VIDEO);
			Services = new GameServiceContainer();
			Components = new GameComponentCollection();
			Content = new ContentManager(Services);
			Window = new GameWindow(
				GraphicsDeviceManager.DefaultBackBufferWidth,
				GraphicsDeviceManager.DefaultBackBufferHeight
			);
			LaunchParameters = new LaunchParameters();
			TargetElapsedTime = TimeSpan.FromTicks(166667);
			InactiveSleepTime = TimeSpan.FromMilliseconds(20);
			IsFixedTimeStep = true;
			IsActive = true;
		}

		#endregion

		#region Public Properties

		public GameComponentCollection Components
		{
			get;
			private set;
		}

		/// <summary>
		/// Provides a ContentManager for loading assets.
		/// </summary>
		public ContentManager Content
		{
			get;
			set;
		}

		/// <summary>
		/// Provides basic graphics device services.
		/// </summary>
		public GraphicsDevice GraphicsDevice
		{
			get;
			private set;
		}

		public TimeSpan InactiveSleepTime
		{
			get;
			set;
		}

		public bool IsActive
		{
			get;
			private set;
		}

		public bool IsFixedTimeStep
		{
			get;
			set;
		}

		/// <summary>
		/// Determines whether or not the mouse cursor is visible.
		/// </summary>
		public bool IsMouseVisible
		{
			get;
			set;
		}

		public LaunchParameters LaunchParameters
		{
			get;
			private set;
		}

		public TimeSpan TargetElapsedTime
		{
			get;
			set;
		}

		public GameServiceContainer Services
		{
			get;
			private set;
		}

		public GameWindow Window
		{
			get;
			private set;
		}

		#endregion

		#region Public Events

		public event EventHandler<EventArgs> Activated;

		public event EventHandler<EventArgs> Deactivated;

		public event EventHandler<EventArgs> Disposed;

		public event EventHandler<EventArgs> Exiting;

		#endregion
        
		#region IDisposable Methods

		/// <summary>
		/// Releases resources consumed by the Game.
		/// </summary>
		public void Dispose()
        {
			// After an explicit dispose the finalizer is suppressed, so Dispose(false) never runs
			// afterwards for this instance.
			Dispose(true);
            GC.SuppressFinalize(this);
        }

		protected virtual void Dispose(bool disposing)
		{
		}

		#endregion

		#region Public Methods
		/// <summary>
		/// Cleanly exits the game as soon as possible.
		/// This method does not wait for the game to exit. It signals it to do so in the next Update().
		/// </summary>
		public void Exit()
		{
			// This pushes SDL_QUIT onto SDL's queue and returns at once. Run picks up the event on
			// a later poll.
			SDL.SDL_Event evt = new SDL.SDL_Event();
			evt.type = SDL.SDL_EventType.SDL_QUIT;
			SDL.SDL_PushEvent(ref evt);
		}

		/// <summary>
		/// Causes the game to return to a state where elapsed time is zero.
		/// Subsequent calls to Update() will have an elapsed time of zero.
		/// </summary>
		public void ResetElapsedTime()
		{
			previousTime = clock.Elapsed;
			accumulatedTime = TimeSpan.Zero;
		}

        /// <summary>
		/// Suppresses calls to Draw() and causes the game to return to a state
        /// where Draw() has not yet been called. This will not prevent user
        /// input from being processed during the next Update(). To suppress
        /// calls to both Draw() and Update() please use Game.Tick() instead.
		/// </summary>
		public void SuppressDraw()
        {
			suppressDraw = true;
        }

		/// <summary>
		/// Updates and renders the game one time. If the target elapsed time
		/// has not yet passed then Update() will not be called.
		/// </summary>
		public void RunOneFrame()
		{
			TimeSpan now = clock.Elapsed;
			accumulatedTime += now - previousTime;
			previousTime = now;
			GameTime gameTime = null;
			if (!IsFixedTimeStep)
			{
				totalGameTime += accumulatedTime;
				gameTime = new GameTime(totalGameTime, accumulatedTime, false);
				accumulatedTime = TimeSpan.Zero;
				Update(gameTime);
			}
			// A fixed step runs one Update of TargetElapsedTime for each step that has passed,
			// running slowly when more than one is due.
			for (int steps = 0; IsFixedTimeStep && accumulatedTime >= TargetElapsedTime; steps += 1)
			{
				accumulatedTime -= TargetElapsedTime;
				totalGameTime += TargetElapsedTime;
				gameTime = new GameTime(totalGameTime, TargetElapsedTime, steps > 0 || accumulatedTime >= TargetElapsedTime);
				Update(gameTime);
			}
			if (gameTime == null)
			{
				return;
			}
			if (suppressDraw)
			{
				suppressDraw = false;
			}
			else if (BeginDraw())
			{
				Draw(gameTime);
				EndDraw();
			}
		}

		/// <summary>
		/// Begins running the game. This method will not return until Exit()
		/// has been called, a user trips an exit condition, or an error occurs.
		/// </summary>
		public void Run()
		{
			DeviceManager.CreateDevice();
			GraphicsDevice = ((IGraphicsDeviceService) Services.GetService(typeof(IGraphicsDeviceService))).GraphicsDevice;
			Initialize();
			LoadContent();
			BeginRun();
			ResetElapsedTime();

			/* This is just the loop, where XNA usually sits
			 * and waits in a Windows message loop. The loop
			 * ends when the game calls SDL_QUIT for us. */
			SDL.SDL_Event evt;
			int polled;
			// SDL_PollEvent returns 1 or 0, so this condition never fails. The loop ends only
			// through the break below.
			while ((polled = SDL.SDL_PollEvent(out evt)) >= 0)
			{
				// When the queue is empty the loop spins, and Sleep(0) gives up the rest of the
				// time slice to any other ready thread.
				System.Threading.Thread.Sleep(0);
				// An empty queue leaves evt as it was, so it is not handled again: a frame runs.
				if (polled == 0)
				{
					Tick();
					continue;
				}
				if (evt.type == SDL.SDL_EventType.SDL_QUIT)
				{
					// This is so the game can do cleanup and maybe save some data
					OnExiting(null, null);
					break;
				}
				if (evt.type == SDL.SDL_EventType.SDL_WINDOWEVENT)
				{
					HandleWindowEvent(evt.window);
				}
				else if (Mouse.HandleEvent(evt))
				{
					// A frame runs after each button change, so that Update sees a quick click's
					// press and its release apart.
					Tick();
				}
			}
			EndRun();
			UnloadContent();
		}

		/// <summary>
		/// With a fixed step this waits until the next step is due, then runs a frame.
		/// </summary>
		public void Tick()
		{
			TimeSpan wait;
			// Sleep drops parts of a millisecond, so the wait is measured again after it.
			while (IsFixedTimeStep && (wait = TargetElapsedTime - accumulatedTime - (clock.Elapsed - previousTime)) > TimeSpan.Zero)
			{
				System.Threading.Thread.Sleep(wait);
			}
			RunOneFrame();
		}
		
		#endregion

		#region Protected Methods

		protected virtual bool BeginDraw()
		{
			return DeviceManager.BeginDraw();
		}

		protected virtual void EndDraw()
		{
			DeviceManager.EndDraw();
		}

		protected virtual void BeginRun()
		{
		}

		protected virtual void EndRun()
		{
		}

		protected virtual void LoadContent()
		{
		}

		protected virtual void UnloadContent()
		{
		}

		#endregion

		#region Protected EarlyInit/Update/Draw Methods
		/// <summary>
		/// Called after the Game and GraphicsDevice are created, but before LoadContent.
		/// Reference page contains code sample.
		/// </summary>
		protected virtual void Initialize()
		{
        	// Count is read on every pass, so components added during another component's
        	// Initialize are initialized as well.
        	for (int i = 0; i < Components.Count; i += 1)
			{
				Components[i].Initialize();
			}
		}

		/// <summary>
		/// Called when the game should draw itself.
		/// </summary>
		/// <param name="gameTime">Provides a snapshot of timing values.</param>
		protected virtual void Draw(GameTime gameTime)
		{
			for (int i = 0; i < Components.Count; i += 1)
			{
				IDrawable drawable = Components[i] as IDrawable;
				if (drawable != null && drawable.Visible)
				{
					drawable.Draw(gameTime);
				}
			}
		}

		/// <summary>
		/// Called when the game should update itself.
		/// </summary>
		/// <param name="gameTime">Provides a snapshot of timing values.</param>
		protected virtual void Update(GameTime gameTime)
		{
			for (int i = 0; i < Components.Count; i += 1)
			{
				GameComponent component = Components[i] as GameComponent;
				if (component != null && component.Enabled)
				{
					component.Update(gameTime);
				}
			}
		}
		#endregion

		#region Protected Event Methods

		protected virtual void OnExiting(object sender, EventArgs args)
		{
			// Events are raised only when at least one handler is subscribed. The same holds for
			// Activated and Deactivated.
			if (Exiting != null)
			{
				Exiting(sender, args);
			}
		}

		protected virtual void OnActivated(object sender, EventArgs args)
		{
			if (Activated != null)
			{
				Activated(sender, args);
			}
		}

		protected virtual void OnDeactivated(object sender, EventArgs args)
		{
			if (Deactivated != null)
			{
				Deactivated(sender, args);
			}
		}

		protected virtual bool ShowMissingRequirementMessage(Exception exception)
		{
			return false;
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// The device manager registered in Services, as GraphicsDeviceManager's constructor does.
		/// </summary>
		private IGraphicsDeviceManager DeviceManager
		{
			get
			{
				return (IGraphicsDeviceManager) Services.GetService(typeof(IGraphicsDeviceManager));
			}
		}

		/// <summary>
		/// A size change reaches the window's ClientSizeChanged; focus sets IsActive and raises
		/// Activated or Deactivated when it changes.
		/// </summary>
		private void HandleWindowEvent(SDL.SDL_WindowEvent window)
		{
			if (window.windowEvent == SDL.SDL_WindowEventID.SDL_WINDOWEVENT_SIZE_CHANGED)
			{
				Window.OnSizeChanged();
			}
			else if (window.windowEvent == SDL.SDL_WindowEventID.SDL_WINDOWEVENT_FOCUS_GAINED && !IsActive)
			{
				IsActive = true;
				OnActivated(this, EventArgs.Empty);
			}
			else if (window.windowEvent == SDL.SDL_WindowEventID.SDL_WINDOWEVENT_FOCUS_LOST && IsActive)
			{
				IsActive = false;
				OnDeactivated(this, EventArgs.Empty);
			}
		}

		#endregion
	}
}
