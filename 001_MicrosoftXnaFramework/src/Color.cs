namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// A colour of four bytes, stored R, G, B, A as in a texture's pixels.
	/// </summary>
	public struct Color
	{
		#region Public Properties

		public byte R
		{
			get;
			set;
		}

		public byte G
		{
			get;
			set;
		}

		public byte B
		{
			get;
			set;
		}

		public byte A
		{
			get;
			set;
		}

		public static Color Black
		{
			get
			{
				return new Color(0, 0, 0, 255);
			}
		}

		public static Color CornflowerBlue
		{
			get
			{
				return new Color(100, 149, 237, 255);
			}
		}

		public static Color Transparent
		{
			get
			{
				return new Color(0, 0, 0, 0);
			}
		}

		#endregion

		#region Public Constructors

		public Color(int r, int g, int b, int a)
		{
			R = (byte) r;
			G = (byte) g;
			B = (byte) b;
			A = (byte) a;
		}

		#endregion
	}
}
