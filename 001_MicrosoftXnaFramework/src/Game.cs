using System;

using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

using SDL2;

namespace Microsoft.Xna.Framework
{
	public class Game : IDisposable
	{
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
		}

        /// <summary>
		/// Suppresses calls to Draw() and causes the game to return to a state
        /// where Draw() has not yet been called. This will not prevent user
        /// input from being processed during the next Update(). To suppress
        /// calls to both Draw() and Update() please use Game.Tick() instead.
		/// </summary>
		public void SuppressDraw()
        {
        }

		/// <summary>
		/// Updates and renders the game one time. If the target elapsed time
		/// has not yet passed then Update() will not be called.
		/// </summary>
		public void RunOneFrame()
		{
		}

		/// <summary>
		/// Begins running the game. This method will not return until Exit()
		/// has been called, a user trips an exit condition, or an error occurs.
		/// </summary>
		public void Run()
		{
			/* This is just the loop, where XNA usually sits
			 * and waits in a Windows message loop. The loop
			 * ends when the game calls SDL_QUIT for us. */
			SDL.SDL_Event evt;
			// SDL_PollEvent returns 1 or 0, so this condition never fails. The loop ends only
			// through the break below.
			while (SDL.SDL_PollEvent(out evt) >= 0)
			{
				// When the queue is empty the loop spins, and Sleep(0) gives up the rest of the
				// time slice to any other ready thread.
				System.Threading.Thread.Sleep(0);
				if (evt.type == SDL.SDL_EventType.SDL_QUIT)
				{
					// This is so the game can do cleanup and maybe save some data
					OnExiting(null, null);
					break;
				}
			}
		}

		public void Tick()
		{
		}
		
		#endregion

		#region Protected Methods

		protected virtual bool BeginDraw()
		{
			return true;
		}

		protected virtual void EndDraw()
		{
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
		}

		/// <summary>
		/// Called when the game should update itself.
		/// </summary>
		/// <param name="gameTime">Provides a snapshot of timing values.</param>
		protected virtual void Update(GameTime gameTime)
		{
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
	}
}
