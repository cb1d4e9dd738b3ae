namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// What Game asks of its graphics device manager, found in Game.Services.
	/// </summary>
	public interface IGraphicsDeviceManager
	{
		void CreateDevice();

		bool BeginDraw();

		void EndDraw();
	}
}
