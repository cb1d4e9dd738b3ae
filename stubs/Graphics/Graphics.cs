// Stand-in for the renderer (Microsoft.Xna.Framework.Graphics): it keeps device state and pixel
// buffers, clears them, loads and saves PNG images and shows the back buffer in the SDL window,
// but rasterizes nothing: no sprite, mesh or shader is ever drawn.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

using SDL2;
using StbImageSharp;
using StbImageWriteSharp;

namespace Microsoft.Xna.Framework.Graphics
{
	/// <summary>
	/// Holds the back buffer, the current render target, the viewport and the pipeline states.
	/// </summary>
	public class GraphicsDevice : IDisposable
	{
		#region Private Fields

		private Texture2D backBuffer;

		private Texture2D target;

		#endregion

		#region Public Properties

		public GraphicsAdapter Adapter
		{
			get;
			private set;
		}

		public DisplayMode DisplayMode
		{
			get
			{
				return Adapter.CurrentDisplayMode;
			}
		}

		public PresentationParameters PresentationParameters
		{
			get;
			private set;
		}

		public Viewport Viewport
		{
			get;
			set;
		}

		public SamplerStateCollection SamplerStates
		{
			get;
			private set;
		}

		public DepthStencilState DepthStencilState
		{
			get;
			set;
		}

		#endregion

		#region Public Constructors

		public GraphicsDevice(GraphicsAdapter adapter, GraphicsProfile graphicsProfile, PresentationParameters presentationParameters)
		{
			Adapter = adapter;
			SamplerStates = new SamplerStateCollection();
			Reset(presentationParameters);
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Takes new parameters: a new back buffer of their size becomes the target, with a full
		/// viewport.
		/// </summary>
		public void Reset(PresentationParameters presentationParameters)
		{
			PresentationParameters = presentationParameters;
			backBuffer = new Texture2D(this, presentationParameters.BackBufferWidth, presentationParameters.BackBufferHeight);
			SetRenderTarget(null);
		}

		/// <summary>
		/// Draws into the render target from now on, or into the back buffer for null; the viewport
		/// becomes the whole target.
		/// </summary>
		public void SetRenderTarget(RenderTarget2D renderTarget)
		{
			target = renderTarget ?? backBuffer;
			Viewport = new Viewport(0, 0, target.Width, target.Height);
		}

		/// <summary>
		/// Fills the current target's pixels inside the viewport with the colour.
		/// </summary>
		public void Clear(Color color)
		{
			int left = Math.Max(0, Viewport.X);
			int top = Math.Max(0, Viewport.Y);
			int right = Math.Min(target.Width, Viewport.X + Viewport.Width);
			int bottom = Math.Min(target.Height, Viewport.Y + Viewport.Height);
			Span<uint> pixels = MemoryMarshal.Cast<byte, uint>(target.Pixels.AsSpan());
			uint packed = (uint) (color.R | color.G << 8 | color.B << 16 | color.A << 24);
			for (int y = top; y < bottom && left < right; y += 1)
			{
				pixels.Slice(y * target.Width + left, right - left).Fill(packed);
			}
		}

		/// <summary>
		/// Copies the back buffer into the window given by PresentationParameters.DeviceWindowHandle.
		/// </summary>
		public unsafe void Present()
		{
			IntPtr window = PresentationParameters.DeviceWindowHandle;
			fixed (byte* pixels = backBuffer.Pixels)
			{
				IntPtr surface = SDL.SDL_CreateRGBSurfaceWithFormatFrom(
					(IntPtr) pixels,
					backBuffer.Width,
					backBuffer.Height,
					32,
					backBuffer.Width * 4,
					SDL.SDL_PIXELFORMAT_ABGR8888
				);
				SDL.SDL_UpperBlit(surface, IntPtr.Zero, SDL.SDL_GetWindowSurface(window), IntPtr.Zero);
				SDL.SDL_FreeSurface(surface);
			}
			SDL.SDL_UpdateWindowSurface(window);
		}

		public void Dispose()
		{
		}

		#endregion
	}

	/// <summary>
	/// An image of Width x Height pixels, four bytes each (R, G, B, A).
	/// </summary>
	public class Texture2D
	{
		#region Public Properties

		public int Width
		{
			get;
			private set;
		}

		public int Height
		{
			get;
			private set;
		}

		internal byte[] Pixels
		{
			get;
			private set;
		}

		#endregion

		#region Public Constructors

		public Texture2D(GraphicsDevice graphicsDevice, int width, int height)
		{
			Width = width;
			Height = height;
			Pixels = new byte[width * height * 4];
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Decodes an image (PNG and the other formats stb_image reads).
		/// </summary>
		public static Texture2D FromStream(GraphicsDevice graphicsDevice, Stream stream)
		{
			ImageResult image = ImageResult.FromStream(stream, StbImageSharp.ColorComponents.RedGreenBlueAlpha);
			Texture2D texture = new Texture2D(graphicsDevice, image.Width, image.Height);
			texture.Pixels = image.Data;
			return texture;
		}

		/// <summary>
		/// Encodes the pixels as a PNG image of width x height, the texture's own size.
		/// </summary>
		public void SaveAsPng(Stream stream, int width, int height)
		{
			new ImageWriter().WritePng(Pixels, width, height, StbImageWriteSharp.ColorComponents.RedGreenBlueAlpha, stream);
		}

		#endregion
	}

	/// <summary>
	/// A texture that GraphicsDevice.SetRenderTarget makes the target of Clear.
	/// </summary>
	public class RenderTarget2D : Texture2D
	{
		public RenderTarget2D(GraphicsDevice graphicsDevice, int width, int height, bool mipMap, SurfaceFormat preferredFormat, DepthFormat preferredDepthFormat) : base(graphicsDevice, width, height)
		{
		}
	}

	/// <summary>
	/// Holds the parameters declared in an effect's source, by name; no shader runs.
	/// </summary>
	public class Effect
	{
		public EffectParameterCollection Parameters
		{
			get;
			private set;
		}

		/// <summary>
		/// Reads the top-level declarations of the source (HLSL), such as "float4x4 World;" or
		/// "texture Texture;", as parameters.
		/// </summary>
		public Effect(GraphicsDevice graphicsDevice, string source)
		{
			Parameters = new EffectParameterCollection();
			foreach (Match match in Regex.Matches(source, @"^\s*(?:float\w*|matrix|texture\w*)\s+(\w+)\s*[;:=]", RegexOptions.Multiline))
			{
				Parameters[match.Groups[1].Value] = new EffectParameter();
			}
		}
	}

	/// <summary>
	/// An effect's parameters by name; an undeclared name throws KeyNotFoundException.
	/// </summary>
	public class EffectParameterCollection : Dictionary<string, EffectParameter>
	{
	}

	public class EffectParameter
	{
		/// <summary>
		/// Takes a value for the shader; no shader runs, so it is not kept.
		/// </summary>
		public void SetValue(Matrix value)
		{
		}
	}

	public class SpriteBatch
	{
	}

	public enum TextureFilter
	{
		Linear,
		Anisotropic
	}

	public class SamplerState
	{
		public static readonly SamplerState AnisotropicClamp = new SamplerState { Filter = TextureFilter.Anisotropic };

		public static readonly SamplerState LinearWrap = new SamplerState { Filter = TextureFilter.Linear };

		public TextureFilter Filter
		{
			get;
			set;
		}

		public float MipMapLevelOfDetailBias
		{
			get;
			set;
		}
	}

	public class SamplerStateCollection
	{
		private SamplerState[] states = new SamplerState[16];

		public SamplerState this[int index]
		{
			get
			{
				return states[index];
			}
			set
			{
				states[index] = value;
			}
		}
	}

	public class DepthStencilState
	{
		public static readonly DepthStencilState DepthRead = new DepthStencilState();
	}
}
