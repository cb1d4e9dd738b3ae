/*
 * xUnit tests of the component plumbing. They check the service container's argument checks and
 * replacement, the component collection's add and remove events, and how a drawable component
 * picks up the device service and loads and unloads content. They also check that Visible and
 * DrawOrder raise events only on change, and that GraphicsDeviceInformation.Clone copies its
 * presentation parameters.
 */
using System;
using System.Collections.Generic;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Xunit;

namespace MicrosoftXnaFramework.Tests
{
	/// <summary>
	/// Counts its calls; OnUpdate runs after each Update is counted.
	/// </summary>
	public class Probe : DrawableGameComponent
	{
		public int Loads, Unloads, Updates, Draws;

		/// <summary>
		/// Defaults to a no-op, so tests that don't hook into Update need not set it.
		/// </summary>
		public Action OnUpdate = () => { };

		public Probe(Game game) : base(game)
		{
		}

		protected override void LoadContent()
		{
			Loads += 1;
		}

		protected override void UnloadContent()
		{
			Unloads += 1;
		}

		public override void Update(GameTime gameTime)
		{
			Updates += 1;
			OnUpdate();
		}

		public override void Draw(GameTime gameTime)
		{
			Draws += 1;
		}
	}

	public class ComponentTests
	{
		[Fact]
		public void ServicesAreCheckedAddedReplacedAndRemoved()
		{
			GameServiceContainer services = new GameServiceContainer();
			Assert.Throws<ArgumentNullException>(() => services.AddService(null, "a"));
			Assert.Throws<ArgumentNullException>(() => services.AddService(typeof(string), null));
			// A value that is not an instance of the service type is refused: an int is not a
			// string.
			Assert.Throws<ArgumentException>(() => services.AddService(typeof(string), 1));
			Assert.Null(services.GetService(typeof(string)));
			services.AddService(typeof(IComparable), "a");
			// Adding the same type again replaces the value instead of throwing; the later value
			// wins.
			services.AddService(typeof(IComparable), "b");
			Assert.Equal("b", services.GetService(typeof(IComparable)));
			services.RemoveService(typeof(IComparable));
			Assert.Null(services.GetService(typeof(IComparable)));
		}

		[Fact]
		public void CollectionEventsCarryTheComponent()
		{
			GameComponentCollection components = new GameComponentCollection();
			List<string> seen = new List<string>();
			// The handlers log each component's Enabled flag, which tells first and second apart
			// in the event order.
			components.ComponentAdded += (sender, args) => seen.Add("+" + ((GameComponent) args.GameComponent).Enabled);
			components.ComponentRemoved += (sender, args) => seen.Add("-" + ((GameComponent) args.GameComponent).Enabled);
			GameComponent first = new GameComponent(null);
			GameComponent second = new GameComponent(null);
			second.Enabled = false;
			components.Add(first);
			components.Add(second);
			// The expected log has only four entries, so a refused null raises no event.
			Assert.Throws<ArgumentException>(() => components.Add(null));
			// Clear is expected to raise ComponentRemoved for each item, in the order the items
			// were added.
			components.Clear();
			Assert.Equal(new[] { "+True", "+False", "-True", "-False" }, seen);
			Assert.Empty(components);
		}

		[Fact]
		public void DrawableTakesTheServiceDeviceThenLoadsContent()
		{
			Game game = new Game();
			GraphicsDeviceManager graphics = new GraphicsDeviceManager(game);
			((IGraphicsDeviceManager) graphics).CreateDevice();
			Probe probe = new Probe(game);
			probe.Initialize();
			Assert.Same(graphics.GraphicsDevice, probe.GraphicsDevice);
			Assert.Equal(1, probe.Loads);
			// Dispose is expected to unload content exactly once.
			probe.Dispose();
			Assert.Equal(1, probe.Unloads);
		}

		[Fact]
		public void DrawableWithoutDeviceServiceLoadsNothing()
		{
			// No GraphicsDeviceManager is registered, so the test expects no device and no
			// LoadContent call.
			Probe probe = new Probe(new Game());
			probe.Initialize();
			Assert.Null(probe.GraphicsDevice);
			Assert.Equal(0, probe.Loads);
		}

		[Fact]
		public void DrawableRaisesItsEventsOnlyOnChange()
		{
			Probe probe = new Probe(new Game());
			int changes = 0;
			probe.VisibleChanged += (sender, args) => changes += 1;
			// Weights of 1 and 10 let one total show which events fired: 11 means each fired once.
			probe.DrawOrderChanged += (sender, args) => changes += 10;
			// Assigning true and 0 is expected to raise neither event.
			probe.Visible = true;
			probe.DrawOrder = 0;
			Assert.Equal(0, changes);
			probe.Visible = false;
			probe.DrawOrder = 5;
			Assert.Equal(11, changes);
		}

		[Fact]
		public void DeviceInformationCloneHasItsOwnParameters()
		{
			GraphicsDeviceInformation information = new GraphicsDeviceInformation();
			information.PresentationParameters = new PresentationParameters { BackBufferWidth = 640, IsFullScreen = true };
			// The original must keep its 640 after the clone's width changes, so Clone must not
			// share PresentationParameters; IsFullScreen checks that the other values were copied.
			GraphicsDeviceInformation clone = information.Clone();
			clone.PresentationParameters.BackBufferWidth = 320;
			Assert.Equal(640, information.PresentationParameters.BackBufferWidth);
			Assert.True(clone.PresentationParameters.IsFullScreen);
		}
	}
}
