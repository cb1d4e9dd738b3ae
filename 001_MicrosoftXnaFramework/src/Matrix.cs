using System;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// A 4x4 matrix for row vectors (v * M): M41, M42, M43 hold the translation. The sixteen fields
	/// lie in row order, so the static methods read them as a float array.
	/// </summary>
	public unsafe struct Matrix
	{
		#region Public Fields

		public float M11, M12, M13, M14;

		public float M21, M22, M23, M24;

		public float M31, M32, M33, M34;

		public float M41, M42, M43, M44;

		#endregion

		#region Public Static Properties

		public static Matrix Identity
		{
			get
			{
				return new Matrix { M11 = 1f, M22 = 1f, M33 = 1f, M44 = 1f };
			}
		}

		#endregion

		#region Public Static Methods

		public static void CreateScale(float xScale, float yScale, float zScale, out Matrix result)
		{
			result = new Matrix { M11 = xScale, M22 = yScale, M33 = zScale, M44 = 1f };
		}

		/// <summary>
		/// Rows: right, up, backward (the opposite of forward), then the position.
		/// </summary>
		public static Matrix CreateWorld(Vector3 position, Vector3 forward, Vector3 up)
		{
			Vector3 right = Vector3.Normalize(Vector3.Cross(forward, up));
			up = Vector3.Normalize(Vector3.Cross(right, forward));
			Vector3 backward = -Vector3.Normalize(forward);
			return new Matrix
			{
				M11 = right.X, M12 = right.Y, M13 = right.Z,
				M21 = up.X, M22 = up.Y, M23 = up.Z,
				M31 = backward.X, M32 = backward.Y, M33 = backward.Z,
				M41 = position.X, M42 = position.Y, M43 = position.Z, M44 = 1f
			};
		}

		/// <summary>
		/// A right-handed view matrix: the camera looks down its own -Z axis.
		/// </summary>
		public static Matrix CreateLookAt(Vector3 cameraPosition, Vector3 cameraTarget, Vector3 cameraUpVector)
		{
			Vector3 z = Vector3.Normalize(cameraPosition - cameraTarget);
			Vector3 x = Vector3.Normalize(Vector3.Cross(cameraUpVector, z));
			Vector3 y = Vector3.Cross(z, x);
			return new Matrix
			{
				M11 = x.X, M12 = y.X, M13 = z.X,
				M21 = x.Y, M22 = y.Y, M23 = z.Y,
				M31 = x.Z, M32 = y.Z, M33 = z.Z,
				M41 = -Vector3.Dot(x, cameraPosition),
				M42 = -Vector3.Dot(y, cameraPosition),
				M43 = -Vector3.Dot(z, cameraPosition),
				M44 = 1f
			};
		}

		/// <summary>
		/// A right-handed projection with a vertical field of view in radians; depth runs from 0
		/// at the near plane to 1 at the far one.
		/// </summary>
		public static Matrix CreatePerspectiveFieldOfView(float fieldOfView, float aspectRatio, float nearPlaneDistance, float farPlaneDistance)
		{
			float yScale = 1f / (float) Math.Tan(fieldOfView / 2f);
			return new Matrix
			{
				M11 = yScale / aspectRatio,
				M22 = yScale,
				M33 = farPlaneDistance / (nearPlaneDistance - farPlaneDistance),
				M34 = -1f,
				M43 = nearPlaneDistance * farPlaneDistance / (nearPlaneDistance - farPlaneDistance)
			};
		}

		/// <summary>
		/// The rotation matrix of a unit quaternion: v * M rotates v by the quaternion.
		/// </summary>
		public static Matrix CreateFromQuaternion(Quaternion q)
		{
			return new Matrix
			{
				M11 = 1f - 2f * (q.Y * q.Y + q.Z * q.Z),
				M12 = 2f * (q.X * q.Y + q.Z * q.W),
				M13 = 2f * (q.X * q.Z - q.Y * q.W),
				M21 = 2f * (q.X * q.Y - q.Z * q.W),
				M22 = 1f - 2f * (q.X * q.X + q.Z * q.Z),
				M23 = 2f * (q.Y * q.Z + q.X * q.W),
				M31 = 2f * (q.X * q.Z + q.Y * q.W),
				M32 = 2f * (q.Y * q.Z - q.X * q.W),
				M33 = 1f - 2f * (q.X * q.X + q.Y * q.Y),
				M44 = 1f
			};
		}

		/// <summary>
		/// Gauss-Jordan elimination with partial pivoting; a singular matrix gives non-finite
		/// values.
		/// </summary>
		public static Matrix Invert(Matrix matrix)
		{
			Matrix result = Identity;
			float* a = &matrix.M11;
			float* r = &result.M11;
			for (int col = 0; col < 4; col += 1)
			{
				int pivot = col;
				for (int row = col + 1; row < 4; row += 1)
				{
					if (Math.Abs(a[row * 4 + col]) > Math.Abs(a[pivot * 4 + col]))
					{
						pivot = row;
					}
				}
				for (int k = 0; k < 4; k += 1)
				{
					float swap = a[col * 4 + k];
					a[col * 4 + k] = a[pivot * 4 + k];
					a[pivot * 4 + k] = swap;
					swap = r[col * 4 + k];
					r[col * 4 + k] = r[pivot * 4 + k];
					r[pivot * 4 + k] = swap;
				}
				float divisor = a[col * 4 + col];
				for (int k = 0; k < 4; k += 1)
				{
					a[col * 4 + k] /= divisor;
					r[col * 4 + k] /= divisor;
				}
				for (int row = 0; row < 4; row += 1)
				{
					float factor = a[row * 4 + col];
					for (int k = 0; row != col && k < 4; k += 1)
					{
						a[row * 4 + k] -= factor * a[col * 4 + k];
						r[row * 4 + k] -= factor * r[col * 4 + k];
					}
				}
			}
			return result;
		}

		#endregion

		#region Operators

		public static Matrix operator *(Matrix left, Matrix right)
		{
			Matrix result = new Matrix();
			float* a = &left.M11;
			float* b = &right.M11;
			float* r = &result.M11;
			for (int i = 0; i < 16; i += 1)
			{
				for (int k = 0; k < 4; k += 1)
				{
					r[i] += a[i / 4 * 4 + k] * b[k * 4 + i % 4];
				}
			}
			return result;
		}

		#endregion
	}
}
