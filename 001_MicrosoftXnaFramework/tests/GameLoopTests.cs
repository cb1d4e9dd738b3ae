/*
 * Drives the Game loop against a real SDL window. A TestGame's Probe component calls a script with
 * its update count, and that script is how a test acts during Run: it exits, resizes the window or
 * pushes SDL events at chosen frames. After Run returns, the test checks the counts, the GameTime
 * of each update, the viewports and the mouse states; one test ticks the loop by hand instead.
 */
using System;
using System.Collections.Generic;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using SDL2;
using Xunit;

namespace MicrosoftXnaFramework.Tests
{
	/// <summary>
	/// A game with a device manager and a Probe, whose updates run the script with their count.
	/// </summary>
	public class TestGame : Game
	{
		public GraphicsDeviceManager Graphics;

		public Probe Probe;

		public int Initializes, Loads;

		public List<GameTime> Times = new List<GameTime>();

		public TestGame(Action<int> script)
		{
			Graphics = new GraphicsDeviceManager(this);
			Probe = new Probe(this);
			// The count is read when the lambda runs, so the script gets the probe's update count
			// at that moment, and the tests act when it reaches 1, 3 or 4.
			Probe.OnUpdate = () => script(Probe.Updates);
			Components.Add(Probe);
		}

		protected override void Initialize()
		{
			Initializes += 1;
			// The base call initializes the components and calls LoadContent; without it Loads and
			// Probe.Loads would stay 0.
			base.Initialize();
		}

		protected override void LoadContent()
		{
			Loads += 1;
		}

		protected override void Update(GameTime gameTime)
		{
			Times.Add(gameTime);
			// The base call updates the enabled components, the Probe and so the script among
			// them; without it no test could reach Exit.
			base.Update(gameTime);
		}
	}

	public class GameLoopTests
	{
		[Fact]
		public void RunInitializesOnceThenUpdatesAndDrawsUntilExit()
		{
			TestGame game = null;
			// Declared first and assigned here because the lambda refers to game itself.
			game = new TestGame(frame => { if (frame == 3) game.Exit(); });
			// With a variable step each frame has one update and one draw, which is why equal
			// counts of 3 are expected.
			game.IsFixedTimeStep = false;
			Probe hidden = new Probe(game) { Enabled = false, Visible = false };
			game.Components.Add(hidden);
			bool exiting = false;
			game.Exiting += (sender, args) => exiting = true;
			game.Run();
			Assert.True(exiting);
			// Exit in the third update still lets that frame draw, so updates and draws are both
			// 3.
			Assert.Equal(new[] { 1, 1, 1, 3, 3 }, new[] { game.Initializes, game.Loads, game.Probe.Loads, game.Probe.Updates, game.Probe.Draws });
			Assert.Equal(new[] { 1, 0, 0 }, new[] { hidden.Loads, hidden.Updates, hidden.Draws });
			Assert.Same(game.Graphics.GraphicsDevice, game.GraphicsDevice);
		}

		[Fact]
		public void FixedStepUpdatesByTheTargetTimeAndSuppressDrawSkipsOneDraw()
		{
			TestGame game = new TestGame(frame => { });
			game.TargetElapsedTime = TimeSpan.FromMilliseconds(10);
			((IGraphicsDeviceManager) game.Graphics).CreateDevice();
			game.ResetElapsedTime();
			game.RunOneFrame();
			Assert.Empty(game.Times);
			game.Tick();
			// Only the next draw is skipped, so over the three ticks the probe draws one time
			// fewer than it updates.
			game.SuppressDraw();
			game.Tick();
			game.Tick();
			Assert.All(game.Times, time => Assert.Equal(TimeSpan.FromMilliseconds(10), time.ElapsedGameTime));
			// Fixed steps add up exactly: after 3 updates of 10 ms the total is 30 ms.
			Assert.Equal(TimeSpan.FromMilliseconds(10 * game.Times.Count), game.Times[game.Times.Count - 1].TotalGameTime);
			Assert.Equal(game.Probe.Updates - 1, game.Probe.Draws);
		}

		[Fact]
		public void WindowResizeReachesClientSizeChangedWithTheNewViewport()
		{
			TestGame game = null;
			Viewport seen = new Viewport();
			game = new TestGame(frame =>
			{
				if (frame == 1)
				{
					// The resize goes through SDL, not the manager, so the game must learn of it
					// from SDL's events before the exit on frame 3.
					SDL.SDL_SetWindowSize(game.Window.Handle, 640, 360);
				}
				if (frame == 3)
				{
					game.Exit();
				}
			});
			game.Window.ClientSizeChanged += (sender, args) => seen = game.GraphicsDevice.Viewport;
			game.Run();
			Assert.Equal(new[] { 640, 360, 640 }, new[] { seen.Width, seen.Height, game.GraphicsDevice.PresentationParameters.BackBufferWidth });
		}

		[Fact]
		public void CreateDeviceTakesPreparedSettingsAndApplyChangesResizesTheWindow()
		{
			Game game = new Game();
			GraphicsDeviceManager graphics = new GraphicsDeviceManager(game);
			List<string> events = new List<string>();
			graphics.PreparingDeviceSettings += (sender, args) =>
			{
				events.Add("preparing");
				args.GraphicsDeviceInformation.PresentationParameters.BackBufferWidth = 300;
			};
			graphics.DeviceCreated += (sender, args) => events.Add("created");
			graphics.DeviceResetting += (sender, args) => events.Add("resetting");
			graphics.DeviceReset += (sender, args) => events.Add("reset");
			((IGraphicsDeviceManager) game.Services.GetService(typeof(IGraphicsDeviceManager))).CreateDevice();
			Assert.Equal(300, graphics.GraphicsDevice.PresentationParameters.BackBufferWidth);
			graphics.PreferredBackBufferWidth = 320;
			graphics.PreferredBackBufferHeight = 200;
			// On the existing device this is expected to reset it rather than create another, and
			// to resize the window to 320 by 200.
			graphics.ApplyChanges();
			int width, height;
			SDL.SDL_GetWindowSize(game.Window.Handle, out width, out height);
			Assert.Equal(new[] { 320, 200, 320 }, new[] { width, height, graphics.GraphicsDevice.Viewport.Width });
			Assert.Equal(new[] { "preparing", "created", "resetting", "reset" }, events);
		}

		[Fact]
		public void FocusLostDeactivatesTheGameAndSkipsItsDraws()
		{
			TestGame game = null;
			game = new TestGame(frame =>
			{
				if (frame == 1)
				{
					SDL.SDL_Event evt = new SDL.SDL_Event();
					evt.type = SDL.SDL_EventType.SDL_WINDOWEVENT;
					evt.window.windowEvent = SDL.SDL_WindowEventID.SDL_WINDOWEVENT_FOCUS_LOST;
					// The event waits in SDL's queue until the game polls, so frame 1 still draws;
					// the later frames update but do not draw, giving 3 updates and 1 draw.
					SDL.SDL_PushEvent(ref evt);
				}
				if (frame == 3)
				{
					game.Exit();
				}
			});
			bool deactivated = false;
			game.Deactivated += (sender, args) => deactivated = true;
			game.Run();
			Assert.True(deactivated);
			Assert.False(game.IsActive);
			Assert.Equal(new[] { 3, 1 }, new[] { game.Probe.Updates, game.Probe.Draws });
		}

		[Fact]
		public void PushedMouseEventsShowInTheMouseStateAndEachButtonChangeReachesAnUpdate()
		{
			TestGame game = null;
			List<MouseState> seen = new List<MouseState>();
			// Read before the game runs, because the check is a rise of 120 from this value.
			int wheel = Mouse.GetState().ScrollWheelValue;
			game = new TestGame(frame =>
			{
				seen.Add(Mouse.GetState());
				if (frame == 1)
				{
					SDL.SDL_Event evt = new SDL.SDL_Event();
					evt.type = SDL.SDL_EventType.SDL_MOUSEWHEEL;
					evt.wheel.y = 1;
					SDL.SDL_PushEvent(ref evt);
					evt = new SDL.SDL_Event();
					evt.type = SDL.SDL_EventType.SDL_MOUSEBUTTONDOWN;
					evt.button.button = SDL.SDL_BUTTON_LEFT;
					evt.button.x = 10;
					evt.button.y = 20;
					SDL.SDL_PushEvent(ref evt);
					// A quick click: the release is queued with the press.
					evt.type = SDL.SDL_EventType.SDL_MOUSEBUTTONUP;
					// Same button and position, only the type changes; seen[1] from the second
					// update must show Pressed and seen[2] Released, so the two are expected on
					// different frames.
					SDL.SDL_PushEvent(ref evt);
				}
				if (frame == 4)
				{
					game.Exit();
				}
			});
			game.Run();
			Assert.Equal(ButtonState.Pressed, seen[1].LeftButton);
			Assert.Equal(new[] { 10, 20, wheel + 120 }, new[] { seen[1].X, seen[1].Y, seen[1].ScrollWheelValue });
			Assert.Equal(ButtonState.Released, seen[2].LeftButton);
		}
	}
}
