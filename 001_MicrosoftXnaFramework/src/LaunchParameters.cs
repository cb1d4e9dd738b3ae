using System.Collections.Generic;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// Parameters the game was launched with, by name.
	/// </summary>
	public class LaunchParameters : Dictionary<string, string>
	{
	}
}
