// Stand-in: our own P/Invoke binding of only the SDL2 calls this project makes, to Debian's
// native SDL2 (package libsdl2-2.0-0, which ships libSDL2-2.0.so.0). SDL itself is the real one.
using System;
using System.Runtime.InteropServices;

namespace SDL2
{
	public static class SDL
	{
		#region Constants and Enums

		private const string nativeLibName = "libSDL2-2.0.so.0";

		public const uint SDL_INIT_VIDEO = 0x00000020;

		public const int SDL_WINDOWPOS_CENTERED = 0x2FFF0000;

		public const uint SDL_WINDOW_FULLSCREEN_DESKTOP = 0x00001001;

		/// <summary>
		/// Bytes R, G, B, A in memory on a little-endian machine.
		/// </summary>
		public const uint SDL_PIXELFORMAT_ABGR8888 = 0x16762004;

		public const byte SDL_BUTTON_LEFT = 1;

		public enum SDL_bool
		{
			SDL_FALSE,
			SDL_TRUE
		}

		/// <summary>
		/// SDL defines many more event types; only these are declared here, so any other polled
		/// event comes back as an unnamed enum value.
		/// </summary>
		public enum SDL_EventType : uint
		{
			SDL_QUIT = 0x100,
			SDL_WINDOWEVENT = 0x200,
			SDL_MOUSEMOTION = 0x400,
			SDL_MOUSEBUTTONDOWN,
			SDL_MOUSEBUTTONUP,
			SDL_MOUSEWHEEL
		}

		/// <summary>
		/// SDL has more window event IDs than these three.
		/// </summary>
		public enum SDL_WindowEventID : byte
		{
			SDL_WINDOWEVENT_SIZE_CHANGED = 6,
			SDL_WINDOWEVENT_FOCUS_GAINED = 12,
			SDL_WINDOWEVENT_FOCUS_LOST = 13
		}

		#endregion

		#region Structs

		[StructLayout(LayoutKind.Sequential)]
		public struct SDL_WindowEvent
		{
			public SDL_EventType type;
			public uint timestamp;
			public uint windowID;
			public SDL_WindowEventID windowEvent;
			private byte padding1, padding2, padding3;
			public int data1;
			public int data2;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct SDL_MouseMotionEvent
		{
			public SDL_EventType type;
			public uint timestamp;
			public uint windowID;
			public uint which;
			public uint state;
			public int x;
			public int y;
			public int xrel;
			public int yrel;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct SDL_MouseButtonEvent
		{
			public SDL_EventType type;
			public uint timestamp;
			public uint windowID;
			public uint which;
			public byte button;
			public byte state;
			public byte clicks;
			private byte padding1;
			public int x;
			public int y;
		}

		/// <summary>
		/// SDL's mouse wheel event goes on after y, starting with a direction field; this one stops
		/// at y, so in an event built and pushed from here those fields stay zero.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		public struct SDL_MouseWheelEvent
		{
			public SDL_EventType type;
			public uint timestamp;
			public uint windowID;
			public uint which;
			public int x;
			public int y;
		}

		/// <summary>
		/// SDL_Event is a 56-byte union; each view starts at offset 0.
		/// </summary>
		[StructLayout(LayoutKind.Explicit, Size = 56)]
		public struct SDL_Event
		{
			[FieldOffset(0)]
			public SDL_EventType type;
			[FieldOffset(0)]
			public SDL_WindowEvent window;
			[FieldOffset(0)]
			public SDL_MouseMotionEvent motion;
			[FieldOffset(0)]
			public SDL_MouseButtonEvent button;
			[FieldOffset(0)]
			public SDL_MouseWheelEvent wheel;
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct SDL_DisplayMode
		{
			public uint format;
			public int w;
			public int h;
			public int refresh_rate;
			public IntPtr driverdata;
		}

		#endregion

		#region Functions

		[DllImport(nativeLibName)]
		public static extern int SDL_Init(uint flags);

		[DllImport(nativeLibName)]
		public static extern void SDL_PumpEvents();

		/// <summary>
		/// Returns 1 and fills the event, or 0 and leaves it untouched when the queue is empty.
		/// </summary>
		[DllImport(nativeLibName)]
		public static extern int SDL_PollEvent(out SDL_Event _event);

		[DllImport(nativeLibName)]
		public static extern int SDL_PushEvent(ref SDL_Event _event);

		[DllImport(nativeLibName)]
		public static extern int SDL_GetCurrentDisplayMode(int displayIndex, out SDL_DisplayMode mode);

		[DllImport(nativeLibName)]
		public static extern IntPtr SDL_CreateWindow(string title, int x, int y, int w, int h, uint flags);

		[DllImport(nativeLibName)]
		public static extern void SDL_GetWindowPosition(IntPtr window, out int x, out int y);

		[DllImport(nativeLibName)]
		public static extern void SDL_GetWindowSize(IntPtr window, out int w, out int h);

		[DllImport(nativeLibName)]
		public static extern void SDL_SetWindowSize(IntPtr window, int w, int h);

		[DllImport(nativeLibName)]
		public static extern void SDL_SetWindowResizable(IntPtr window, SDL_bool resizable);

		[DllImport(nativeLibName)]
		public static extern void SDL_SetWindowBordered(IntPtr window, SDL_bool bordered);

		[DllImport(nativeLibName)]
		public static extern int SDL_SetWindowFullscreen(IntPtr window, uint flags);

		[DllImport(nativeLibName)]
		public static extern IntPtr SDL_GetWindowSurface(IntPtr window);

		[DllImport(nativeLibName)]
		public static extern int SDL_UpdateWindowSurface(IntPtr window);

		[DllImport(nativeLibName)]
		public static extern IntPtr SDL_CreateRGBSurfaceWithFormatFrom(IntPtr pixels, int width, int height, int depth, int pitch, uint format);

		/// <summary>
		/// SDL_BlitSurface is a macro for this call.
		/// </summary>
		[DllImport(nativeLibName)]
		public static extern int SDL_UpperBlit(IntPtr src, IntPtr srcrect, IntPtr dst, IntPtr dstrect);

		[DllImport(nativeLibName)]
		public static extern void SDL_FreeSurface(IntPtr surface);

		#endregion
	}
}
