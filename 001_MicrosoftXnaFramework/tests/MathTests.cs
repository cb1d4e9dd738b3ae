/*
 * Checks Matrix.Invert, whose product with the matrix must give the identity to four decimals, and
 * Ray.Intersects, which must give a distance only for a plane ahead of the ray.
 */
using System;

using Microsoft.Xna.Framework;
using Xunit;

namespace MicrosoftXnaFramework.Tests
{
	public class MathTests
	{
		[Fact]
		public void InvertUndoesAMatrixThatNeedsPivoting()
		{
			// M11 is zero, so inverting must take the first pivot from another row.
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
	}
}
