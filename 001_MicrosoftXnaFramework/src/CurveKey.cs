using System;

namespace Microsoft.Xna.Framework
{
    /// <summary>
    /// Defines a single point on a curve.
    /// </summary>
	[Serializable]
	public partial class CurveKey : IEquatable<CurveKey>, IComparable<CurveKey>
	{
		#region Public Properties

		/// <summary>
        /// Gets or sets the continuity mode for this key.
        /// </summary>
        public CurveContinuity Continuity
        {
            get;
            set;
        }

		/// <summary>
        /// Gets the position for this key.
        /// </summary>
        public float Position
        {
            // The private setter keeps a key from being moved after it is added, so the order set
            // by the collection's sort cannot be changed through the key.
            get;
            private set;
        }

		/// <summary>
        /// Gets or sets the input tangent for this key.
        /// </summary>
        public float TangentIn
        {
            get;
            set;
        }

		/// <summary>
        /// Gets or sets the output tangent for this key.
        /// </summary>
        public float TangentOut
        {
            get;
            set;
        }

		/// <summary>
        /// Gets or sets the value for this key.
        /// </summary>
        public float Value
        {
            get;
            set;
        }

        #endregion

        #region Public Constructors

		/// <summary>
		/// Creates a key at a position, with its value, tangents and continuity.
		/// </summary>
		public CurveKey(float position, float value, float tangentIn, float tangentOut, CurveContinuity continuity)
		{
			Position = position;
			Value = value;
			TangentIn = tangentIn;
			TangentOut = tangentOut;
			Continuity = continuity;
		}

        #endregion

        #region Public Methods
        
		/// <summary>
        /// Creates a new CurveKey.
        /// </summary>
        public CurveKey Clone()
        {
            // All five fields are copied, including Continuity, which none of the equality members
            // compare.
            return new CurveKey(
                Position,
                Value,
                TangentIn,
                TangentOut,
                Continuity
            );
        }

        #endregion
        
		#region IComparable Members

        /// <summary>
        /// Keys are ordered by Position alone, and this drives the sort in CurveKeyCollection.Add.
        /// A null other throws when its Position is read.
        /// </summary>
        public int CompareTo(CurveKey other)
		{
			return Position.CompareTo(other.Position);
		}

        #endregion

        #region IEquatable Members
        
		/// <summary>
		/// Two nulls are equal. Otherwise this defers to the typed Equals, which compares Position,
		/// Value and both tangents.
		/// </summary>
		public static bool operator ==(CurveKey a, CurveKey b)
        {
            if (ReferenceEquals(a, null))
            {
                return ReferenceEquals(b, null);
            }
            return a.Equals(b);
        }

        public static bool operator !=(CurveKey a, CurveKey b)
        {
            return !(a == b);
        }
        
		/// <summary>
		/// Only Position is compared here. The typed overload below also compares Value and the
		/// tangents, so the two overloads can return different results.
		/// </summary>
		public override bool Equals(object obj)
		{
			bool result = base.Equals(obj);

			// Note: Curve keys are equal if their positions are equal.

			if (obj is CurveKey)
			{
				result = Position.Equals(((CurveKey)obj).Position);
			}

			return result;
		}

        public bool Equals(CurveKey other)
        {
            if (ReferenceEquals(other, null))
            {
                return false;
            }
            return (
                Position == other.Position &&
                Value == other.Value &&
                TangentIn == other.TangentIn &&
                TangentOut == other.TangentOut
            );
        }

        #endregion

        #region System.Object Methods

		/// <summary>
		/// The hash uses Position only, so keys that are equal under either Equals overload always
		/// hash alike.
		/// </summary>
		public override int GetHashCode()
		{
			return Position.GetHashCode();
		}

        #endregion
    }
}
