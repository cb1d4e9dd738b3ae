using System;
using Microsoft.Xna.Framework.Graphics;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// Base class for games and game components that have visible presence.
	/// </summary>
	public partial class DrawableGameComponent : GameComponent, IDrawable
	{
		#region Private Fields

		private Game game;

		private GraphicsDevice device;

		private DrawableState drawable = new DrawableState();

		#endregion

		#region Public Constructors

		public DrawableGameComponent(Game game) : base(game)
		{
			this.game = game;
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets the GraphicsDevice from the associated IGraphicsDeviceService.
		/// </summary>
		public GraphicsDevice GraphicsDevice
		{
			get
			{
				return device;
			}
		}

		/// <summary>
		/// Indicates the order in which draw calls occur in relation to other objects in a GameComponentCollection.
		/// </summary>
		public int DrawOrder
		{
			get
			{
				return drawable.DrawOrder;
			}
			set
			{
				// DrawOrderChanged is raised only when the value actually changes. Setting the
				// same value again is silent.
				if (drawable.DrawOrder != value)
				{
					drawable.DrawOrder = value;
					OnDrawOrderChanged(this, EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Indicates whether this component is drawable.
		/// </summary>
		public bool Visible
		{
			get
			{
				return drawable.Visible;
			}
			set
			{
				// Visible follows the same rule: no event is raised unless the value differs.
				if (drawable.Visible != value)
				{
					drawable.Visible = value;
					OnVisibleChanged(this, EventArgs.Empty);
				}
			}
		}

		#endregion

		#region Public Events

		/// <summary>
		/// Raised when the DrawOrder property changes.
		/// </summary>
		public event EventHandler<EventArgs> DrawOrderChanged
		{
			// Handlers are stored on the drawable object, and OnDrawOrderChanged raises them
			// through it.
			add
			{
				drawable.DrawOrderChanged += value;
			}
			remove
			{
				drawable.DrawOrderChanged -= value;
			}
		}

		/// <summary>
		/// Raised when the Visible property changes.
		/// </summary>
		public event EventHandler<EventArgs> VisibleChanged
		{
			add
			{
				drawable.VisibleChanged += value;
			}
			remove
			{
				drawable.VisibleChanged -= value;
			}
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// The device is taken from the registered IGraphicsDeviceService if one exists.
		/// LoadContent runs only when a device was found, so without that service the component
		/// never loads content.
		/// </summary>
		public override void Initialize()
		{
			if (game.Services.GetService(typeof(IGraphicsDeviceService)) != null)
			{
				device = ((IGraphicsDeviceService) game.Services.GetService(
					typeof(IGraphicsDeviceService)
				)).GraphicsDevice;
			}
			if (device != null)
			{
				LoadContent();
			}
		}

		/// <summary>
		/// UnloadContent runs only on an explicit dispose, before the base class releases its own
		/// state.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				UnloadContent();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Called when the DrawableGameComponent needs to be drawn.
		/// </summary>
		/// <remarks>Override this method with component-specific drawing code.</remarks>
		/// <param name="gameTime">Time passed since the last call to Draw.</param>
		public virtual void Draw(GameTime gameTime) {}

		#endregion

		#region Protected Methods

		/// <summary>
		/// Called when graphics resources need to be loaded.
		/// </summary>
		protected virtual void LoadContent()
		{
		}

		/// <summary>
		/// Called when graphics resources need to be unloaded.
		/// </summary>
		protected virtual void UnloadContent()
		{
		}

		/// <summary>
		/// Explicit Visible change event initialization method that invokes the
		/// event.
		/// </summary>
		/// <param name="sender">DrawableGameComponent object.</param>
		/// <param name="args">Arguments for event's action.</param>
		protected virtual void OnVisibleChanged(object sender, EventArgs args)
		{
			// The event is raised through drawable, which owns the subscribed handlers.
			drawable.OnVisibleChanged(sender, args);
		}

		/// <summary>
		/// Explicit DrawOrder change event initialization method that invokes the
		/// event.
		/// </summary>
		/// <param name="sender">DrawableGameComponent object.</param>
		/// <param name="args">Arguments for event's action.</param>
		protected virtual void OnDrawOrderChanged(object sender, EventArgs args)
		{
			drawable.OnDrawOrderChanged(sender, args);
		}

		#endregion

		#region Private Classes

		/// <summary>
		/// Holds DrawOrder and Visible with their handlers, and raises them.
		/// </summary>
		private class DrawableState
		{
			public int DrawOrder;

			public bool Visible = true;

			public event EventHandler<EventArgs> DrawOrderChanged;

			public event EventHandler<EventArgs> VisibleChanged;

			public void OnDrawOrderChanged(object sender, EventArgs args)
			{
				if (DrawOrderChanged != null)
				{
					DrawOrderChanged(sender, args);
				}
			}

			public void OnVisibleChanged(object sender, EventArgs args)
			{
				if (VisibleChanged != null)
				{
					VisibleChanged(sender, args);
				}
			}
		}

		#endregion
	}
}
