namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// The points P where Dot(Normal, P) + D = 0.
	/// </summary>
	public struct Plane
	{
		public Vector3 Normal;

		public float D;

		public Plane(Vector3 normal, float d)
		{
			Normal = normal;
			D = d;
		}
	}
}
