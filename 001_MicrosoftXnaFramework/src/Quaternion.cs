/*
 * A quaternion with X, Y and Z as the vector part and W as the scalar part. CreateFromAxisAngle
 * and CreateFromRotationMatrix build one, Normalize rescales it to unit length, and the product
 * composes two rotations. CreateFromRotationMatrix reads the same element layout that
 * Matrix.CreateFromQuaternion writes, so a unit quaternion taken through both gives back the same
 * rotation.
 */
using System;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// A rotation. a * b rotates by b first, then by a; Matrix.CreateFromQuaternion(a * b) equals
	/// CreateFromQuaternion(b) * CreateFromQuaternion(a).
	/// </summary>
	public struct Quaternion
	{
		#region Public Fields

		public float X;

		public float Y;

		public float Z;

		public float W;

		#endregion

		#region Public Static Properties

		public static Quaternion Identity
		{
			get
			{
				return new Quaternion(0f, 0f, 0f, 1f);
			}
		}

		#endregion

		#region Public Constructors

		public Quaternion(float x, float y, float z, float w)
		{
			X = x;
			Y = y;
			Z = z;
			W = w;
		}

		#endregion

		#region Public Static Methods

		/// <summary>
		/// Only a unit-length axis gives a unit quaternion. Example: axis Up with angle pi gives
		/// about (0, 1, 0, 0), because sin(pi/2) is 1 and cos(pi/2) is 0.
		/// </summary>
		public static Quaternion CreateFromAxisAngle(Vector3 axis, float angle)
		{
			float sin = (float) Math.Sin(angle / 2f);
			return new Quaternion(axis.X * sin, axis.Y * sin, axis.Z * sin, (float) Math.Cos(angle / 2f));
		}

		/// <summary>
		/// The quaternion of a matrix's rotation part, the inverse of Matrix.CreateFromQuaternion.
		/// </summary>
		public static Quaternion CreateFromRotationMatrix(Matrix m)
		{
			// When the trace is positive, s equals 4W, so W is s/4 and the vector parts come from
			// differences of mirrored off-diagonal elements. Identity: the trace is 3 and s is 4,
			// which gives (0, 0, 0, 1).
			float trace = m.M11 + m.M22 + m.M33;
			if (trace > 0f)
			{
				float s = (float) Math.Sqrt(trace + 1f) * 2f;
				return new Quaternion((m.M23 - m.M32) / s, (m.M31 - m.M13) / s, (m.M12 - m.M21) / s, s / 4f);
			}
			// Otherwise the largest diagonal element picks the largest component, which keeps s
			// well away from zero before it is used as a divisor.
			if (m.M11 >= m.M22 && m.M11 >= m.M33)
			{
				float s = (float) Math.Sqrt(1f + m.M11 - m.M22 - m.M33) * 2f;
				return new Quaternion(s / 4f, (m.M12 + m.M21) / s, (m.M13 + m.M31) / s, (m.M23 - m.M32) / s);
			}
			if (m.M22 > m.M33)
			{
				float s = (float) Math.Sqrt(1f + m.M22 - m.M11 - m.M33) * 2f;
				return new Quaternion((m.M21 + m.M12) / s, s / 4f, (m.M32 + m.M23) / s, (m.M31 - m.M13) / s);
			}
			float t = (float) Math.Sqrt(1f + m.M33 - m.M11 - m.M22) * 2f;
			return new Quaternion((m.M31 + m.M13) / t, (m.M32 + m.M23) / t, t / 4f, (m.M12 - m.M21) / t);
		}

		/// <summary>
		/// A zero quaternion has length 0, so every part becomes NaN.
		/// </summary>
		public static Quaternion Normalize(Quaternion q)
		{
			float length = (float) Math.Sqrt(q.X * q.X + q.Y * q.Y + q.Z * q.Z + q.W * q.W);
			return new Quaternion(q.X / length, q.Y / length, q.Z / length, q.W / length);
		}

		#endregion

		#region Operators

		/// <summary>
		/// Hamilton product: W is a.W*b.W minus the dot product of the two vector parts. The
		/// product is not commutative.
		/// </summary>
		public static Quaternion operator *(Quaternion a, Quaternion b)
		{
			return new Quaternion(
				a.W * b.X + a.X * b.W + a.Y * b.Z - a.Z * b.Y,
				a.W * b.Y - a.X * b.Z + a.Y * b.W + a.Z * b.X,
				a.W * b.Z + a.X * b.Y - a.Y * b.X + a.Z * b.W,
				a.W * b.W - a.X * b.X - a.Y * b.Y - a.Z * b.Z
			);
		}

		#endregion
	}
}
