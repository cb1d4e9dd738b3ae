using System;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// Event data for ComponentAdded and ComponentRemoved on GameComponentCollection.
	/// </summary>
	public class GameComponentCollectionEventArgs : EventArgs
	{
		public GameComponentCollectionEventArgs(IGameComponent gameComponent)
		{
			GameComponent = gameComponent;
		}

		/// <summary>
		/// Gets the GameComponent associated with the event.
		/// </summary>
		public IGameComponent GameComponent
		{
			get;
			private set;
		}
	}
}
