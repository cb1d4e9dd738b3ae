namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// How Curve.ComputeTangent sets a key's tangents.
	/// </summary>
	public enum CurveTangent
	{
		Flat,
		Linear,
		Smooth,
		Auto
	}
}
