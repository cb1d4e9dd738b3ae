namespace Microsoft.Xna.Framework
{
	public struct Rectangle
	{
		#region Public Fields

		public int X;

		public int Y;

		public int Width;

		public int Height;

		#endregion

		#region Public Constructors

		public Rectangle(int x, int y, int width, int height)
		{
			X = x;
			Y = y;
			Width = width;
			Height = height;
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// True when the two rectangles share some area; touching edges do not count.
		/// </summary>
		public bool Intersects(Rectangle value)
		{
			return value.X < X + Width && X < value.X + value.Width &&
				value.Y < Y + Height && Y < value.Y + value.Height;
		}

		#endregion
	}
}
