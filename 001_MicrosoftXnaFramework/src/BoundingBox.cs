namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// An axis-aligned box between its Min and Max corners.
	/// </summary>
	public struct BoundingBox
	{
		public Vector3 Min;

		public Vector3 Max;
	}
}
