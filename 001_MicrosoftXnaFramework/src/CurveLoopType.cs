namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// How a Curve is evaluated before its first key and after its last. Constant stays first and
	/// Cycle last: Curve's PreLoop and PostLoop accept only values between them.
	/// </summary>
	public enum CurveLoopType
	{
		Constant,
		Linear,
		Oscillate,
		Cycle
	}
}
