using System;
using System.Collections.Generic;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// Defines a collection of control points on a curve.
	/// </summary>
	public partial class CurveKeyCollection : ICollection<CurveKey>
	{
		#region Private Fields

		private List<CurveKey> innerlist = new List<CurveKey>();

		#endregion

		#region Public Properties

		public int Count
		{
			get
			{
				return innerlist.Count;
			}
		}

		public bool IsReadOnly
		{
			get
			{
				return false;
			}
		}

		public CurveKey this[int index]
		{
			get
			{
				return innerlist[index];
			}
			// The setter does not re-sort. The replacing key must fall between its neighbours'
			// positions to keep the order that Evaluate relies on.
			set
			{
				CurveKey key = innerlist[index];
				OnChanged(key, value);
				innerlist[index] = value;
			}
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Adds a control point to the curve.
		/// </summary>
		/// <param name="item">The control point to add.</param>
		public void Add(CurveKey item)
		{
			// Curve keys are kept in sorted order.
			innerlist.Add(item);
			// Sorting after every Add keeps keys in ascending Position. Keys with the same
			// position are both kept.
			innerlist.Sort();
		}

		/// <summary>
		/// Removes all control points from the curve.
		/// </summary>
		public void Clear()
		{
			innerlist.Clear();
		}

		/// <summary>
		/// Creates a copy of the control points.
		/// </summary>
		public CurveKeyCollection Clone()
		{
			// Each cloned key goes through Add and is re-sorted on the way in.
			CurveKeyCollection newKeys = new CurveKeyCollection();
			foreach (CurveKey key in innerlist)
				newKeys.Add(key.Clone());
			return newKeys;
		}

		/// <summary>
		/// Determines whether the specified key exists in the curve.
		/// </summary>
		/// <param name="item">The curvekey to look for. Can also be null.</param>
		/// <returns>True if the key exists in the keys, false otherwise.</returns>
		public bool Contains(CurveKey item)
		{
			return innerlist.Contains(item);
		}

		/// <summary>
		/// Copies the values to an array.
		/// </summary>
		/// <param name="array">The output array.</param>
		/// <param name="arrayIndex">The starting index.</param>
		public void CopyTo(CurveKey[] array, int arrayIndex)
		{
			innerlist.CopyTo(array, arrayIndex);
		}

		public IEnumerator<CurveKey> GetEnumerator()
		{
			return innerlist.GetEnumerator();
		}

		/// <summary>
		/// Returns an index to a key
		/// </summary>
		/// <param name="item">A control point on the curve.</param>
		/// <returns>Index of the key in control point collection.</returns>
		public int IndexOf(CurveKey item)
		{
			return innerlist.IndexOf(item);
		}

		/// <summary>
		/// Removes the specified key from the collection.
		/// </summary>
		/// <param name="item">Control point to remove from the curve.</param>
		/// <returns>True if the key was removed, false otherwise.</returns>
		public bool Remove(CurveKey item)
		{
			return innerlist.Remove(item);
		}

		/// <summary>
		/// Removes a key from the curve.
		/// </summary>
		/// <param name="index">Index of the key to remove.</param>
		public void RemoveAt(int index)
		{
			innerlist.RemoveAt(index);
		}
		#endregion

		#region IEnumerable Methods
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return innerlist.GetEnumerator();
		}

		#endregion

		#region Not Supported Methods
		void OnChanged(CurveKey o, CurveKey n)
		{
		}
		#endregion
	}
}
