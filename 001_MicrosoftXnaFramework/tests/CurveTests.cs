/*
 * xUnit tests of Curve: Hermite blending inside the key span and holding at Step keys, each loop
 * type outside the span, tangent computation for three keys and for two, deep cloning, rejection
 * of out-of-range loop types, and an empty curve. Keys are added out of position order, and the
 * clone test reads Keys[1] as the key at 4, so the tests expect Curve to keep its keys sorted.
 */
using System;

using Microsoft.Xna.Framework;
using Xunit;

namespace MicrosoftXnaFramework.Tests
{
	public class CurveTests
	{
		/// <summary>
		/// Keys (0, 0) and (4, 8) whose tangents make the span a straight line of slope 2.
		/// </summary>
		private static Curve Line(CurveLoopType preLoop, CurveLoopType postLoop)
		{
			Curve curve = new Curve();
			// Tangents of 8 across a span 4 long give a slope of 2 per unit of position.
			curve.Keys.Add(new CurveKey(4f, 8f, 8f, 8f, CurveContinuity.Smooth));
			curve.Keys.Add(new CurveKey(0f, 0f, 8f, 8f, CurveContinuity.Smooth));
			curve.PreLoop = preLoop;
			curve.PostLoop = postLoop;
			return curve;
		}

		[Fact]
		public void EvaluateInsideTheSpanBlendsHermiteAndHoldsSteps()
		{
			Curve curve = new Curve();
			curve.Keys.Add(new CurveKey(5f, 10f, 0f, 0f, CurveContinuity.Smooth));
			curve.Keys.Add(new CurveKey(0f, 0f, 0f, 4f, CurveContinuity.Smooth));
			curve.Keys.Add(new CurveKey(2f, 4f, 0f, 0f, CurveContinuity.Step));
			// t = 0.5: 4 * 0.5 from the values plus 4 * 0.125 from the first key's out tangent.
			Assert.Equal(2.5f, curve.Evaluate(1f), 4);
			// The key at 2 is Step, so every position from 2 up to the next key holds its value,
			// 4.
			Assert.Equal(4f, curve.Evaluate(3f));
			// At the last key's position the curve returns that key's value.
			Assert.Equal(10f, curve.Evaluate(5f));
		}

		/// <summary>
		/// Keys at 0 and 4 hold values 0 and 8. Cycle maps both -1 and 7 to 3, which gives 6.
		/// Oscillate reflects both -1 and 7 to 1, which gives 2. Constant holds the end values.
		/// Linear after the end continues with slope 2, so position 8 gives 8 + 2 * 4 = 16.
		/// </summary>
		[Theory]
		[InlineData(CurveLoopType.Constant, -1f, 0f)]
		[InlineData(CurveLoopType.Cycle, -1f, 6f)]
		[InlineData(CurveLoopType.Oscillate, -1f, 2f)]
		[InlineData(CurveLoopType.Constant, 7f, 8f)]
		[InlineData(CurveLoopType.Cycle, 7f, 6f)]
		[InlineData(CurveLoopType.Oscillate, 7f, 2f)]
		[InlineData(CurveLoopType.Linear, -1f, -2.5f)]
		[InlineData(CurveLoopType.Linear, 8f, 16f)]
		public void EvaluateOutsideTheSpanFollowsTheLoopType(CurveLoopType loop, float position, float expected)
		{
			Assert.Equal(expected, Line(loop, loop).Evaluate(position), 4);
		}

		[Theory]
		[InlineData(CurveTangent.Flat, new float[] { 0f, 0f, 0f, 0f, 0f, 0f })]
		[InlineData(CurveTangent.Auto, new float[] { 0f, 0f, 0f, 0f, 0f, 0f })]
		[InlineData(CurveTangent.Linear, new float[] { 1f, 1f, 1f, 2f, 2f, 2f })]
		[InlineData(CurveTangent.Smooth, new float[] { 1.5f, 1.5f, 1.5f, 1.5f, 1.5f, 1.5f })]
		public void ComputeTangentsSetsEachKeyByType(CurveTangent type, float[] expected)
		{
			Curve curve = new Curve();
			curve.Keys.Add(new CurveKey(0f, 0f, 9f, 9f, CurveContinuity.Smooth));
			curve.Keys.Add(new CurveKey(1f, 1f, 9f, 9f, CurveContinuity.Smooth));
			curve.Keys.Add(new CurveKey(2f, 3f, 9f, 9f, CurveContinuity.Smooth));
			curve.ComputeTangents(type);
			for (int i = 0; i < 3; i += 1)
			{
				Assert.Equal(expected[i * 2], curve.Keys[i].TangentIn, 4);
				Assert.Equal(expected[i * 2 + 1], curve.Keys[i].TangentOut, 4);
			}
		}

		[Fact]
		public void TangentsOnTwoKeysUseTheirSlope()
		{
			Curve curve = new Curve();
			curve.Keys.Add(new CurveKey(0f, 0f, 9f, 9f, CurveContinuity.Smooth));
			curve.Keys.Add(new CurveKey(2f, 4f, 9f, 9f, CurveContinuity.Smooth));
			// With two keys, Flat is expected to zero only the outer tangents; the inner tangents
			// between the keys take the slope (4 - 0) / (2 - 0) = 2.
			curve.ComputeTangents(CurveTangent.Flat);
			Assert.Equal(new[] { 0f, 2f, 2f, 0f }, new[] { curve.Keys[0].TangentIn, curve.Keys[0].TangentOut, curve.Keys[1].TangentIn, curve.Keys[1].TangentOut });
			// Smooth on the last of two keys has no third key to read, so it takes the slope too.
			curve.ComputeTangent(1, CurveTangent.Smooth);
			Assert.Equal(new[] { 2f, 2f }, new[] { curve.Keys[1].TangentIn, curve.Keys[1].TangentOut });
		}

		[Fact]
		public void CloneEvaluatesAlikeAndIsIndependent()
		{
			Curve curve = Line(CurveLoopType.Cycle, CurveLoopType.Oscillate);
			Curve clone = curve.Clone();
			// Positions -1, 7 and 1 exercise PreLoop Cycle, PostLoop Oscillate and the span
			// itself, so the clone must carry both loop types and the keys.
			Assert.Equal(curve.Evaluate(-1f), clone.Evaluate(-1f));
			Assert.Equal(curve.Evaluate(7f), clone.Evaluate(7f));
			Assert.Equal(curve.Evaluate(1f), clone.Evaluate(1f));
			// Index 1 is the key at 4; changing the clone's key must not change the original's
			// value of 8.
			clone.Keys[1].Value = 100f;
			Assert.Equal(8f, curve.Keys[1].Value);
		}

		[Fact]
		public void LoopsOutsideTheEnumAreRejected()
		{
			Curve curve = new Curve();
			// Values just outside the range from Constant to Cycle are refused; 4 is one past
			// Cycle.
			Assert.Throws<ArgumentException>(() => curve.PreLoop = (CurveLoopType) (-1));
			Assert.Throws<ArgumentException>(() => curve.PostLoop = (CurveLoopType) 4);
			curve.PostLoop = CurveLoopType.Cycle;
			Assert.Equal(CurveLoopType.Cycle, curve.PostLoop);
		}

		[Fact]
		public void EmptyCurveAndItsCloneEvaluateToZero()
		{
			Curve curve = new Curve();
			// With no keys, Evaluate is expected to return 0 instead of throwing.
			Assert.Equal(0f, curve.Evaluate(1f));
			Assert.Equal(0f, curve.Clone().Evaluate(1f));
		}
	}
}
