/*
 * Holds one frame's timing: total game time so far, the time this step covers, and the
 * running-slowly flag, all fixed at construction.
 */
using System;

namespace Microsoft.Xna.Framework
{
	public class GameTime
	{
		public GameTime(TimeSpan totalGameTime, TimeSpan elapsedGameTime, bool isRunningSlowly)
		{
			TotalGameTime = totalGameTime;
			ElapsedGameTime = elapsedGameTime;
			IsRunningSlowly = isRunningSlowly;
		}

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
