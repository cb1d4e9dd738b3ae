using System;
using System.IO;

using Microsoft.Xna.Framework.Graphics;

namespace Microsoft.Xna.Framework.Content
{
	/// <summary>
	/// Loads assets by name from RootDirectory.
	/// </summary>
	public class ContentManager
	{
		public string RootDirectory
		{
			get;
			set;
		}

		public IServiceProvider ServiceProvider
		{
			get;
			private set;
		}

		public ContentManager(IServiceProvider serviceProvider)
		{
			ServiceProvider = serviceProvider;
			RootDirectory = string.Empty;
		}

		/// <summary>
		/// An Effect is read from its source file, RootDirectory/assetName.fx, on the device of
		/// the IGraphicsDeviceService.
		/// </summary>
		public T Load<T>(string assetName)
		{
			IGraphicsDeviceService service = (IGraphicsDeviceService) ServiceProvider.GetService(typeof(IGraphicsDeviceService));
			string source = File.ReadAllText(Path.Combine(RootDirectory, assetName + ".fx"));
			return (T) (object) new Effect(service.GraphicsDevice, source);
		}
	}
}
