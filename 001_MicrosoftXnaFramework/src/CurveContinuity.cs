namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// Whether a CurveKey blends into the next key or holds its value until it.
	/// </summary>
	public enum CurveContinuity
	{
		Smooth,
		Step
	}
}
