/*
 * A base game component: Enabled starts true, and Initialize, Update and the protected
 * Dispose(bool) are empty virtual hooks for subclasses to override.
 */
using System;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// Base class for game components; Game.Update updates it while Enabled.
	/// </summary>
	public class GameComponent : IGameComponent, IDisposable
	{
		#region Public Properties

		public bool Enabled
		{
			get;
			set;
		}

		#endregion

		#region Public Constructors

		public GameComponent(Game game)
		{
			Enabled = true;
		}

		#endregion

		#region Public Methods

		public virtual void Initialize()
		{
		}

		public virtual void Update(GameTime gameTime)
		{
		}

		/// <summary>
		/// Runs the overridable Dispose(true), then tells the garbage collector to skip finalizing
		/// this object.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion

		#region Protected Methods

		protected virtual void Dispose(bool disposing)
		{
		}

		#endregion
	}
}
