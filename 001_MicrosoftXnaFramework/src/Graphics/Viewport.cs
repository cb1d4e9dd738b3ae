namespace Microsoft.Xna.Framework.Graphics
{
	/// <summary>
	/// The area of the render target that is drawn to, with its depth range.
	/// </summary>
	public struct Viewport
	{
		#region Public Properties

		public int X
		{
			get;
			set;
		}

		public int Y
		{
			get;
			set;
		}

		public int Width
		{
			get;
			set;
		}

		public int Height
		{
			get;
			set;
		}

		public float MinDepth
		{
			get;
			set;
		}

		public float MaxDepth
		{
			get;
			set;
		}

		#endregion

		#region Public Constructors

		/// <summary>
		/// A viewport with the full depth range, 0 to 1.
		/// </summary>
		public Viewport(int x, int y, int width, int height) : this()
		{
			X = x;
			Y = y;
			Width = width;
			Height = height;
			MaxDepth = 1f;
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Maps a screen point (pixels, and a depth between MinDepth and MaxDepth) back into
		/// object space through world, view and projection.
		/// </summary>
		public Vector3 Unproject(Vector3 source, Matrix projection, Matrix view, Matrix world)
		{
			Matrix matrix = Matrix.Invert(world * view * projection);
			source.X = (source.X - X) / Width * 2f - 1f;
			source.Y = 1f - (source.Y - Y) / Height * 2f;
			source.Z = (source.Z - MinDepth) / (MaxDepth - MinDepth);
			float w = source.X * matrix.M14 + source.Y * matrix.M24 + source.Z * matrix.M34 + matrix.M44;
			return Vector3.Transform(source, matrix) * (1f / w);
		}

		#endregion
	}
}
