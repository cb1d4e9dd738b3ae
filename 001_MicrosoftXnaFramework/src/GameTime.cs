using System;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// All three values have private setters, so callers can only read them.
	/// </summary>
	public class GameTime
	{
		public TimeSpan TotalGameTime
		{
			get;
			private set;
		}

		public TimeSpan ElapsedGameTime
		{
			get;
			private set;
		}

		public Boolean IsRunningSlowly
		{
			get;
			private set;
		}
	}
}
