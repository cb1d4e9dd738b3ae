/*
 * The minimal component contract; GameComponent implements it with an empty virtual Initialize.
 */
namespace Microsoft.Xna.Framework
{
	public interface IGameComponent
	{
		void Initialize();
	}
}
