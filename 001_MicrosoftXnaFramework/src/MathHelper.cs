using System;

namespace Microsoft.Xna.Framework
{
	public static class MathHelper
	{
		/// <summary>
		/// Cubic Hermite blend at amount (0 to 1) from value1, leaving with tangent1, to value2,
		/// arriving with tangent2.
		/// </summary>
		public static float Hermite(float amount, float value1, float tangent1, float value2, float tangent2)
		{
			float s2 = amount * amount;
			float s3 = s2 * amount;
			return value1 * (2f * s3 - 3f * s2 + 1f) +
				value2 * (3f * s2 - 2f * s3) +
				tangent1 * (s3 - 2f * s2 + amount) +
				tangent2 * (s3 - s2);
		}

		public static float ToRadians(float degrees)
		{
			return degrees * (float) Math.PI / 180f;
		}
	}
}
