using System;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// A handler may change GraphicsDeviceInformation before the device is created from it.
	/// </summary>
	public class PreparingDeviceSettingsEventArgs : EventArgs
	{
		public GraphicsDeviceInformation GraphicsDeviceInformation
		{
			get;
			private set;
		}

		public PreparingDeviceSettingsEventArgs(GraphicsDeviceInformation graphicsDeviceInformation)
		{
			GraphicsDeviceInformation = graphicsDeviceInformation;
		}
	}
}
