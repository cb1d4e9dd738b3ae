using System;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Xunit;

namespace MicrosoftXnaFramework.Tests
{
	public class MathTests
	{
		// The editor's camera: eye at (0, 0, 8) on the origin, 90 degrees across at 16:9.
		private static readonly Matrix View = Matrix.CreateLookAt(new Vector3(0f, 0f, 8f), new Vector3(), Vector3.Up);

		private static readonly Matrix Projection = Matrix.CreatePerspectiveFieldOfView(2f * (float) Math.Atan(9f / 16f), 16f / 9f, 0.1f, 200f);

		private static readonly Viewport Screen = new Viewport(0, 0, 960, 540);

		private static float? Pick(float x, float y)
		{
			Vector3 near = Screen.Unproject(new Vector3(x, y, 0f), Projection, View, Matrix.Identity);
			Vector3 far = Screen.Unproject(new Vector3(x, y, 1f), Projection, View, Matrix.Identity);
			Vector3 direction = far - near;
			direction.Normalize();
			BoundingBox box = new BoundingBox { Min = new Vector3(0.5f, -1f, 0f), Max = new Vector3(1.5f, 1f, 0f) };
			return new Ray(near, direction).Intersects(box);
		}

		[Fact]
		public void PickRayHitsAFlatBoxUnderTheMouseOnly()
		{
			// x = 1 lies 60 pixels right of the centre: 8 units span half of the 960 pixels.
			Assert.InRange(Pick(540f, 270f).Value, 7.9f, 8f);
			Assert.Null(Pick(480f, 270f));
			Assert.Null(Pick(540f, 20f));
		}

		[Fact]
		public void InvertUndoesAMatrixThatNeedsPivoting()
		{
			Matrix matrix = new Matrix { M12 = 2f, M21 = 3f, M33 = 4f, M34 = 1f, M41 = 5f, M43 = 6f, M44 = 1f };
			Matrix product = matrix * Matrix.Invert(matrix);
			Matrix identity = Matrix.Identity;
			for (int i = 0; i < 16; i += 1)
			{
				unsafe
				{
					Assert.Equal((&identity.M11)[i], (&product.M11)[i], 4);
				}
			}
		}

		[Fact]
		public void RayMeetsAPlaneOnlyAhead()
		{
			Plane plane = new Plane(new Vector3(0f, 0f, 1f), 0f);
			Assert.Equal(8f, new Ray(new Vector3(1f, 2f, 8f), new Vector3(0f, 0f, -1f)).Intersects(plane));
			Assert.Null(new Ray(new Vector3(1f, 2f, 8f), new Vector3(1f, 0f, 0f)).Intersects(plane));
			Assert.Null(new Ray(new Vector3(1f, 2f, 8f), new Vector3(0f, 0f, 1f)).Intersects(plane));
		}

		[Fact]
		public void UnprojectReturnsAProjectedPoint()
		{
			Vector3 point = new Vector3(1f, 0.5f, -2f);
			Matrix viewProjection = View * Projection;
			Vector3 clip = Vector3.Transform(point, viewProjection);
			float w = point.X * viewProjection.M14 + point.Y * viewProjection.M24 + point.Z * viewProjection.M34 + viewProjection.M44;
			Vector3 screen = new Vector3((clip.X / w + 1f) * 480f, (1f - clip.Y / w) * 270f, clip.Z / w);
			Vector3 back = Screen.Unproject(screen, Projection, View, Matrix.Identity);
			Assert.Equal(point.X, back.X, 3);
			Assert.Equal(point.Y, back.Y, 3);
			Assert.Equal(point.Z, back.Z, 3);
		}
	}
}
