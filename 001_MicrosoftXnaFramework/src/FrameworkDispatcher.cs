namespace Microsoft.Xna.Framework
{
	public static class FrameworkDispatcher
	{
		/// <summary>
        /// Services all XNA Framework events that need to run on the main thread.
        /// </summary>
		public static void Update()
		{
			// Gathers pending OS input into SDL's queue without removing any event.
			SDL2.SDL.SDL_PumpEvents();
		}
	}
}
