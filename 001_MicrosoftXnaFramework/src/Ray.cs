using System;

namespace Microsoft.Xna.Framework
{
	public struct Ray
	{
		#region Public Fields

		public Vector3 Position;

		public Vector3 Direction;

		#endregion

		#region Public Constructors

		public Ray(Vector3 position, Vector3 direction)
		{
			Position = position;
			Direction = direction;
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// The distance along Direction to the box, 0 when Position is inside it, or null on a miss
		/// or when the box lies behind the ray.
		/// </summary>
		public float? Intersects(BoundingBox box)
		{
			float near = 0f;
			float far = float.MaxValue;
			float[] position = { Position.X, Position.Y, Position.Z };
			float[] direction = { Direction.X, Direction.Y, Direction.Z };
			float[] min = { box.Min.X, box.Min.Y, box.Min.Z };
			float[] max = { box.Max.X, box.Max.Y, box.Max.Z };
			for (int axis = 0; axis < 3; axis += 1)
			{
				if (direction[axis] == 0f)
				{
					// Parallel to this pair of faces: a miss unless it runs between them.
					if (position[axis] < min[axis] || position[axis] > max[axis])
					{
						return null;
					}
					continue;
				}
				float t1 = (min[axis] - position[axis]) / direction[axis];
				float t2 = (max[axis] - position[axis]) / direction[axis];
				near = Math.Max(near, Math.Min(t1, t2));
				far = Math.Min(far, Math.Max(t1, t2));
				if (near > far)
				{
					return null;
				}
			}
			return near;
		}

		/// <summary>
		/// The distance along Direction to the plane, or null when the ray runs parallel to it or
		/// points away from it.
		/// </summary>
		public float? Intersects(Plane plane)
		{
			float facing = Vector3.Dot(plane.Normal, Direction);
			if (Math.Abs(facing) < 1e-5f)
			{
				return null;
			}
			float distance = -(plane.D + Vector3.Dot(plane.Normal, Position)) / facing;
			if (distance < 0f)
			{
				return null;
			}
			return distance;
		}

		#endregion
	}
}
