using Microsoft.Xna.Framework.Graphics;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// Used to select a GraphicsAdapter and create a GraphicsDevice.
	/// </summary>
	public class GraphicsDeviceInformation
	{
		#region Public Properties

		/// <returns>
		/// The GraphicsAdapter to use with a GraphicsDevice.
		/// </returns>
		public GraphicsAdapter Adapter
		{
			get;
			set;
		}

		/// <returns>
		/// The profile that will be used to create a GraphicsDevice.
		/// </returns>
		public GraphicsProfile GraphicsProfile
		{
			get;
			set;
		}

		/// <returns>
		/// Presentation parameters that represent presenting information like
		/// adapter and display mode information, preferred depth stencil format, and window handles.
		/// </returns>
		public PresentationParameters PresentationParameters
		{
			get;
			set;
		}

		#endregion

        #region Public Methods

		/// <summary>
		/// With this method custom implementations of the IGraphicsDeviceManager interface can
		/// make copies of GraphicsDeviceInformation for use in the selection process.
		/// </summary>
        public GraphicsDeviceInformation Clone()
		{
			// Adapter is shared by reference, while PresentationParameters is rebuilt, so changing
			// the clone's parameters never affects the original. A null PresentationParameters
			// throws when its fields are read.
			GraphicsDeviceInformation clone = new GraphicsDeviceInformation();
			clone.Adapter = this.Adapter;
			clone.GraphicsProfile = this.GraphicsProfile;
			PresentationParameters currentPresParams = this.PresentationParameters;
			// If fields are added to PresentationParameters, they must be listed here too.
			// Otherwise the clone keeps their default values.
			clone.PresentationParameters = new PresentationParameters
			{
				BackBufferWidth = currentPresParams.BackBufferWidth,
				BackBufferHeight = currentPresParams.BackBufferHeight,
				BackBufferFormat = currentPresParams.BackBufferFormat,
				MultiSampleCount = currentPresParams.MultiSampleCount,
				IsFullScreen = currentPresParams.IsFullScreen,
				DepthStencilFormat = currentPresParams.DepthStencilFormat,
				DeviceWindowHandle = currentPresParams.DeviceWindowHandle,
				DisplayOrientation = currentPresParams.DisplayOrientation,
				PresentationInterval = currentPresParams.PresentationInterval,
				RenderTargetUsage = currentPresParams.RenderTargetUsage,
				PresentOptions = currentPresParams.PresentOptions
			};
			return clone;
		}

		#endregion
	}
}
