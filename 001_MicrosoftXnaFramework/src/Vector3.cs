/*
 * A 3D vector with mutable fields, arithmetic operators, and dot and cross products. Its
 * transforms treat the vector as a row on the left of Matrix: Transform adds the fourth row as a
 * translation, and TransformNormal uses only the upper 3x3. Forward is -Z, which matches the
 * right-handed Matrix.CreateLookAt.
 */
using System;

namespace Microsoft.Xna.Framework
{
	public struct Vector3
	{
		#region Public Fields

		public float X;

		public float Y;

		public float Z;

		#endregion

		#region Public Static Properties

		public static Vector3 Up
		{
			get
			{
				return new Vector3(0f, 1f, 0f);
			}
		}

		public static Vector3 Forward
		{
			get
			{
				return new Vector3(0f, 0f, -1f);
			}
		}

		#endregion

		#region Public Constructors

		public Vector3(float x, float y, float z)
		{
			X = x;
			Y = y;
			Z = z;
		}

		public Vector3(Vector2 value, float z) : this(value.X, value.Y, z)
		{
		}

		#endregion

		#region Public Methods

		public float Length()
		{
			return (float) Math.Sqrt(Dot(this, this));
		}

		/// <summary>
		/// The instance form overwrites this vector in place; the static Normalize returns a new
		/// value instead.
		/// </summary>
		public void Normalize()
		{
			this = Normalize(this);
		}

		#endregion

		#region Public Static Methods

		/// <summary>
		/// A zero vector gives a factor of 1/0, which is infinity, and infinity times 0 makes every
		/// component NaN.
		/// </summary>
		public static Vector3 Normalize(Vector3 value)
		{
			return value * (1f / value.Length());
		}

		/// <summary>
		/// Right-handed: (1, 0, 0) crossed with (0, 1, 0) gives (0, 0, 1).
		/// </summary>
		public static Vector3 Cross(Vector3 a, Vector3 b)
		{
			return new Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);
		}

		public static float Dot(Vector3 a, Vector3 b)
		{
			return a.X * b.X + a.Y * b.Y + a.Z * b.Z;
		}

		/// <summary>
		/// Transforms a position as a row vector: rotation, scale and translation apply.
		/// </summary>
		public static Vector3 Transform(Vector3 position, Matrix matrix)
		{
			// Example: (1, 2, 3) through a matrix with an identity 3x3 part and a fourth row of
			// (10, 0, 0) gives (11, 2, 3).
			return TransformNormal(position, matrix) + new Vector3(matrix.M41, matrix.M42, matrix.M43);
		}

		/// <summary>
		/// Transforms a direction: the matrix's translation is left out.
		/// </summary>
		public static Vector3 TransformNormal(Vector3 normal, Matrix matrix)
		{
			// Each output component is the dot product of the input with one column of the 3x3
			// part.
			return new Vector3(
				normal.X * matrix.M11 + normal.Y * matrix.M21 + normal.Z * matrix.M31,
				normal.X * matrix.M12 + normal.Y * matrix.M22 + normal.Z * matrix.M32,
				normal.X * matrix.M13 + normal.Y * matrix.M23 + normal.Z * matrix.M33
			);
		}

		#endregion

		#region Operators

		public static Vector3 operator +(Vector3 a, Vector3 b)
		{
			return new Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
		}

		public static Vector3 operator -(Vector3 a, Vector3 b)
		{
			return new Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
		}

		public static Vector3 operator -(Vector3 value)
		{
			return new Vector3(-value.X, -value.Y, -value.Z);
		}

		public static Vector3 operator *(Vector3 value, float scale)
		{
			return new Vector3(value.X * scale, value.Y * scale, value.Z * scale);
		}

		#endregion
	}
}
