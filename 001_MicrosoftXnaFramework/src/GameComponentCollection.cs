/*
 * Holds a game's components and raises ComponentAdded after each insertion and ComponentRemoved
 * after each removal, passing the affected component in the event arguments. Clearing goes through
 * RemoveItem one item at a time, so every cleared component gets its own removal event; replacing
 * an item with SetItem raises neither event.
 */
using System;
using System.Collections.ObjectModel;

namespace Microsoft.Xna.Framework
{
	public sealed partial class GameComponentCollection : Collection<IGameComponent>
	{
		#region Public Events

		public event EventHandler<GameComponentCollectionEventArgs> ComponentAdded;

		public event EventHandler<GameComponentCollectionEventArgs> ComponentRemoved;

		#endregion

		#region Protected Methods

		protected override void ClearItems()
		{
			int index = 0;
			// index stays at zero, so each pass removes the current first item until the
			// collection is empty.
			while (index < Count)
			{
				RemoveItem(index);
			}
			Items.Clear();
		}

		protected override void InsertItem(int index, IGameComponent item)
		{
			if (item == null)
            {
                throw new ArgumentException("item is null!");
            }
			Items.Insert(index, item);
			OnComponentAdded(item);
		}

		protected override void RemoveItem(int index)
		{
			IGameComponent item = null;
			if (index < Items.Count)
			{
				item = this[index];
			}
			Items.RemoveAt(index);
			OnComponentRemoved(item);
		}

		protected override void SetItem(int index, IGameComponent item)
		{
			Items[index] = item;
		}

		#endregion

		#region Private Methods

		private void OnComponentAdded(IGameComponent item)
		{
			if (ComponentAdded != null)
			{
				ComponentAdded(this, new GameComponentCollectionEventArgs(item));
			}
		}

		private void OnComponentRemoved(IGameComponent item)
		{
			if (ComponentRemoved != null)
			{
				ComponentRemoved(this, new GameComponentCollectionEventArgs(item));
			}
		}

		#endregion
	}
}
