/*
 * Plain settable properties with no checks or set defaults, so a new instance starts at each
 * type's zero value: a 0 by 0 back buffer, SurfaceFormat.Color, DepthFormat.None,
 * PresentInterval.Default and a MultiSampleCount of 0.
 */
using System;

namespace Microsoft.Xna.Framework.Graphics
{
	/// <summary>
	/// How the device presents: back buffer, formats, window and mode. GraphicsDeviceInformation.
	/// Clone copies every property.
	/// </summary>
	public class PresentationParameters
	{
		public int BackBufferWidth
		{
			get;
			set;
		}

		public int BackBufferHeight
		{
			get;
			set;
		}

		public SurfaceFormat BackBufferFormat
		{
			get;
			set;
		}

		public int MultiSampleCount
		{
			get;
			set;
		}

		public bool IsFullScreen
		{
			get;
			set;
		}

		public DepthFormat DepthStencilFormat
		{
			get;
			set;
		}

		/// <summary>
		/// Stays IntPtr.Zero until a window handle, such as GameWindow.Handle, is assigned.
		/// </summary>
		public IntPtr DeviceWindowHandle
		{
			get;
			set;
		}

		public DisplayOrientation DisplayOrientation
		{
			get;
			set;
		}

		public PresentInterval PresentationInterval
		{
			get;
			set;
		}

		public RenderTargetUsage RenderTargetUsage
		{
			get;
			set;
		}

		public PresentOptions PresentOptions
		{
			get;
			set;
		}
	}
}
