using System;

namespace Microsoft.Xna.Framework
{
	/// <summary>
	/// Defines a curve.
	/// </summary>
	/// <remarks>
	/// This class contains a collection of CurveKeys which describes a mathematical 
	/// curve and methods to evaluate a point along the curve.
	/// </remarks>
	[Serializable]
	public partial class Curve
	{
		#region Private Fields

		private CurveKeyCollection curveKeys;

		private CurveLoopType preLoop;

		private CurveLoopType postLoop;

		#endregion

		#region Public Constructors

		/// <summary>
		/// Creates an empty curve, Constant before and after its keys.
		/// </summary>
		public Curve()
		{
			curveKeys = new CurveKeyCollection();
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets a value indicating whether the curve is constant.
		/// </summary>
		public bool IsConstant
		{
			get;
			private set;
		}

		/// <summary>
		/// Gets the collection of keys used to define the curve.
		/// </summary>
		public CurveKeyCollection Keys
		{
			get
			{
				return curveKeys;
			}
		}

		/// <summary>
		/// Gets or sets the behavior after traversing the last key on the curve.
		/// </summary>
		public CurveLoopType PostLoop
		{
			get
			{
				return postLoop;
			}
			set
			{
				// The range check relies on the declared order of CurveLoopType, with Constant
				// lowest and Cycle highest. Any value outside that span, such as an integer cast
				// to the enum, throws.
				if ((value < CurveLoopType.Constant) ||
					(value > CurveLoopType.Cycle))
				{
					throw new ArgumentException();
				}
				postLoop = value;
			}
		}

		/// <summary>
		/// Gets or sets the behavior before traversing the first key on the curve.
		/// </summary>
		public CurveLoopType PreLoop
		{
			get
			{
				return preLoop;
			}
			set
			{
				// Same range rule as PostLoop: only values from Constant through Cycle are
				// accepted.
				if ((value < CurveLoopType.Constant) ||
					(value > CurveLoopType.Cycle))
				{
					throw new ArgumentException();
				}
				preLoop = value;
			}
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Creates a new Curve.
		/// </summary>
		/// <returns>The new Curve.</returns>
		public Curve Clone()
		{
			// Each key is cloned, so editing the new curve's keys leaves this curve untouched.
			// Both loop modes are copied before the constant flag is recomputed.
			Curve curve = new Curve();
			curve.curveKeys = new CurveKeyCollection();
			for (int i = 0; i < curveKeys.Count; ++i)
			{
				curve.curveKeys.Add(curveKeys[i].Clone());
			}
			curve.preLoop = preLoop;
			curve.postLoop = postLoop;

			// Fix the constant bit which decides if it's worth hunting keys.
			curve.UpdateIsConstant();

			return curve;
		}

		/// <summary>
		/// Returns the curve value at a position within the curve.
		/// </summary>
		/// <param name="position">Position of the resulting value within the curve</param>
		/// <returns>The value of the position.</returns>
		public float Evaluate(float position)
		{
			// If the collection has a single key return its value.
			if (curveKeys.Count == 1)
				return curveKeys[0].Value;

			// If constant, just return the start.
			if (IsConstant)
				return curveKeys[0].Value;

			// Loop behavior doesn't apply if there are less than two keys.
			if (curveKeys.Count < 2)
				return 0.0f;

			// We have two or more keys...
			CurveKey first = curveKeys[0];
			// Add keeps keys sorted by Position, so first and last bound the curve's span.
			CurveKey last = curveKeys[curveKeys.Count - 1];

			// Is the position withing the keys?
			if (position >= first.Position && position <= last.Position)
			{
				// The scan starts at the second key, and the first key at or past the position
				// closes the segment. Keys at 0, 2 and 5 with position 3 pair 2 with 5, giving t =
				// (3 - 2) / (5 - 2) = 0.333.
				for (int i = 1; i < curveKeys.Count; i += 1)
				{
					// Find the current key.
					CurveKey key = curveKeys[i];
					CurveKey previous = curveKeys[i - 1];

					// The keys are sorted, so if this key is after the position
					// then the last key must have been the one we need to interpolate.
					if (key.Position < position)
						continue;

					// We found the pair of keys for this position.
					float t = (position - previous.Position) / (key.Position - previous.Position);

					// Apply the tangents vs constants.
					if (previous.Continuity == CurveContinuity.Step)
					{
						// A Step key holds its own value across the whole segment. The next key's
						// value is returned only when t reaches 1, which is when the position
						// lands exactly on that key.
						if (t >= 1.0f)
							return key.Value;

						return previous.Value;
					}
					else
					{
						// The blend uses the previous key's out tangent and this key's in tangent,
						// so each tangent only shapes its own side of a key.
						return MathHelper.Hermite(t, previous.Value, previous.TangentOut, key.Value, key.TangentIn);
					}
				}
			}
			else if (position < first.Position)
			{
				if (preLoop == CurveLoopType.Constant)
					return first.Value;
				if (preLoop == CurveLoopType.Cycle)
				{
					// C# % keeps the sign of the dividend, so the offset is negative here and
					// adding length brings it back into the span. For keys from 0 to 4, position
					// -1 gives -1 % 4 = -1, plus 4 is 3, so the curve is evaluated at 3.
					float length = last.Position - first.Position;
					float offset = (position - first.Position) % length;
					if (offset < 0)
						offset += length;
					return Evaluate(first.Position + offset);
				}

				if (preLoop == CurveLoopType.Oscillate)
				{
					// t counts spans before the first key. An even whole part mirrors forward from
					// the first key and an odd one runs backward from the last. For span 0 to 4,
					// position -1 gives t = 0.25 and evaluates at 1, while position -5 gives t =
					// 1.25 and evaluates at 3.
					float t = (first.Position - position) / (last.Position - first.Position);
					if ((int)t % 2 == 0)
						return Evaluate(first.Position + (t - (int)t) * (last.Position - first.Position));
					return Evaluate(first.Position + (1f - (t - (int)t)) * (last.Position - first.Position));
				}

				if (preLoop == CurveLoopType.Linear)
				{
					var p = last.Position - ((position - first.Position) % (last.Position - first.Position));
					var v = last.Value - ((last.Value - first.Value) * ((position - first.Position) / (last.Position - first.Position)));
					return v - ((v - first.Value) * ((p - first.Position) / (last.Position - first.Position)));
				}
			}
			else
			{
				if (postLoop == CurveLoopType.Constant)
					return last.Value;
				if (postLoop == CurveLoopType.Cycle)
					return Evaluate(first.Position + ((position - first.Position) % (last.Position - first.Position)));

				if (postLoop == CurveLoopType.Oscillate)
				{
					// For span 0 to 4, position 6 gives t = 1.5. The whole part 1 is odd, so the
					// direction reverses and the curve is evaluated at (1 - 0.5) * 4 = 2.
					float t = (position - first.Position) / (last.Position - first.Position);
					if ((int)t % 2 == 0)
						return Evaluate(first.Position + (t - (int)t) * (last.Position - first.Position));
					return Evaluate(first.Position + (1f - (t - (int)t)) * (last.Position - first.Position));
				}

				if (postLoop == CurveLoopType.Linear)
				{
					var p = first.Position + ((position - first.Position) % (last.Position - first.Position));
					var v = first.Value + ((last.Value - first.Value) * ((position - first.Position) / (last.Position - first.Position)));
					return v + ((last.Value - v) * ((p - first.Position) / (last.Position - first.Position)));
				}
			}

			return 0f;
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// A curve is constant when it has keys and each of them holds the first key's value with
		/// flat tangents.
		/// </summary>
		private void UpdateIsConstant()
		{
			IsConstant = curveKeys.Count > 0;
			foreach (CurveKey key in curveKeys)
			{
				IsConstant &= key.Value == curveKeys[0].Value && key.TangentIn == 0f && key.TangentOut == 0f;
			}
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Recompute the tangents for a curve based on the type specified.
		/// </summary>
		/// <param name="tangentType">The desired tangent type for both in and out tangents.</param>
		public void ComputeTangents(CurveTangent tangentType)
		{
			// Uses the same tangent type for both the in and out sides of every key.
			ComputeTangents(tangentType, tangentType);
		}

		/// <summary>
		/// With zero keys nothing happens, and with one key the loop stops at once. With exactly
		/// two keys the requested types are ignored: the outer tangents become 0 and the inner ones
		/// the straight-line slope.
		/// </summary>
		public void ComputeTangents(CurveTangent tangentInType, CurveTangent tangentOutType)
		{
			for (int i = 0; i < curveKeys.Count; ++i)
			{
				// Can't do anything with a single key.
				if (curveKeys.Count == 1)
					break;

				// First handle cases where we are either at the
				// start or the end of the key collection.
				if (i == 0)
				{
					// First key and there are only two keys.
					if (curveKeys.Count == 2)
					{
						// For keys (0, 0) and (2, 4) the slope is 2. Two keys at the same position
						// make this a float division by zero, which yields infinity or NaN rather
						// than throwing.
						var slope = (curveKeys[1].Value - curveKeys[0].Value) /
                            (curveKeys[1].Position - curveKeys[0].Position);

						curveKeys[0].TangentIn = 0.0f;
						curveKeys[0].TangentOut = slope;
						curveKeys[1].TangentIn = slope;
						curveKeys[1].TangentOut = 0.0f;
						break;
					}

					// Compute first segment tangent;
					ComputeTangent(i, tangentInType, tangentOutType);
				}
				else if (i == curveKeys.Count - 1)
				{
					// Compute last segment tangent.
					ComputeTangent(i, tangentInType, tangentOutType);
				}
				else
				{
					// Compute internal segment tangent.
					ComputeTangent(i, tangentInType, tangentOutType);
				}
			}
		}

		/// <summary>
		/// Recompute the tangents for one key in a curve based on the type specified.
		/// </summary>
		/// <param name="keyIndex">The index of the key </param>
		/// <param name="tangentType">The desired tangent type for both in and out tangents.</param>
		public void ComputeTangent(int keyIndex, CurveTangent tangentType)
		{
			// Can't do anything with a single key.
			if (curveKeys.Count == 1)
				return;

			// The single-key check above also covers this overload, so either entry point returns
			// early for a lone key.
			ComputeTangent(keyIndex, tangentType, tangentType);
		}

		/// <summary>
		/// Auto and Flat always give 0. Linear is the slope of one adjacent segment. Smooth
		/// averages the two neighbouring slopes, weighting each by the other segment's length. For
		/// positions 0, 1, 2 with values 0, 1, 3, the slopes 1 and 2 give (1 * 1 + 2 * 1) / 2 =
		/// 1.5.
		/// </summary>
		public void ComputeTangent(int keyIndex, CurveTangent tangentInType, CurveTangent tangentOutType)
		{
			// Can't do anything with a single key.
			if (curveKeys.Count == 1)
				return;

			CurveKey key = curveKeys[keyIndex];
			if (keyIndex == 0)
			{
				// With only two keys there is no third key to read, so Smooth falls back to the
				// plain slope between them.
				if (curveKeys.Count == 2)
				{
					switch (tangentInType)
					{
						case CurveTangent.Auto:
							key.TangentIn = 0.0f;
							break;
						case CurveTangent.Flat:
							key.TangentIn = 0.0f;
							break;
						case CurveTangent.Linear:
							key.TangentIn =
								(curveKeys[1].Value - curveKeys[0].Value) /
								(curveKeys[1].Position - curveKeys[0].Position);
							break;
						case CurveTangent.Smooth:
							key.TangentIn =
								(curveKeys[1].Value - curveKeys[0].Value) /
								(curveKeys[1].Position - curveKeys[0].Position);
							break;
					}
					switch (tangentOutType)
					{
						case CurveTangent.Auto:
							key.TangentOut = 0.0f;
							break;
						case CurveTangent.Flat:
							key.TangentOut = 0.0f;
							break;
						case CurveTangent.Linear:
							key.TangentOut =
								(curveKeys[1].Value - curveKeys[0].Value) /
								(curveKeys[1].Position - curveKeys[0].Position);
							break;
						case CurveTangent.Smooth:
							key.TangentOut =
								(curveKeys[1].Value - curveKeys[0].Value) /
								(curveKeys[1].Position - curveKeys[0].Position);
							break;
					}
				}
				else
				{
					switch (tangentInType)
					{
						case CurveTangent.Auto:
							key.TangentIn = 0.0f;
							break;
						case CurveTangent.Flat:
							key.TangentIn = 0.0f;
							break;
						case CurveTangent.Linear:
							key.TangentIn =
								(curveKeys[keyIndex + 1].Value - curveKeys[keyIndex].Value) /
								(curveKeys[keyIndex + 1].Position - curveKeys[keyIndex].Position);
							break;
						case CurveTangent.Smooth:
							// Smooth on the first key reads keyIndex + 2, so this branch needs at
							// least three keys. It uses keys 0, 1 and 2.
							float p0 = curveKeys[keyIndex].Position;
							float p1 = curveKeys[keyIndex + 1].Position;
							float p2 = curveKeys[keyIndex + 2].Position;
							float v0 = curveKeys[keyIndex].Value;
							float v1 = curveKeys[keyIndex + 1].Value;
							float v2 = curveKeys[keyIndex + 2].Value;
							key.TangentIn = ((v1 - v0) * ((p2 - p1) / (p1 - p0)) + (v2 - v1) * ((p1 - p0) / (p2 - p1))) / (p2 - p0);
							break;
					}
					switch (tangentOutType)
					{
						case CurveTangent.Auto:
							key.TangentOut = 0.0f;
							break;
						case CurveTangent.Flat:
							key.TangentOut = 0.0f;
							break;
						case CurveTangent.Linear:
							key.TangentOut =
								(curveKeys[keyIndex + 1].Value - curveKeys[keyIndex].Value) /
								(curveKeys[keyIndex + 1].Position - curveKeys[keyIndex].Position);
							break;
						case CurveTangent.Smooth:
							float p0 = curveKeys[keyIndex].Position;
							float p1 = curveKeys[keyIndex + 1].Position;
							float p2 = curveKeys[keyIndex + 2].Position;
							float v0 = curveKeys[keyIndex].Value;
							float v1 = curveKeys[keyIndex + 1].Value;
							float v2 = curveKeys[keyIndex + 2].Value;
							key.TangentOut = ((v1 - v0) * ((p2 - p1) / (p1 - p0)) + (v2 - v1) * ((p1 - p0) / (p2 - p1))) / (p2 - p0);
							break;
					}
				}
			}
			else if (keyIndex == curveKeys.Count - 1)
			{
				switch (tangentInType)
				{
					case CurveTangent.Auto:
						key.TangentIn = 0.0f;
						break;
					case CurveTangent.Flat:
						key.TangentIn = 0.0f;
						break;
					case CurveTangent.Linear:
						key.TangentIn =
							(curveKeys[keyIndex].Value - curveKeys[keyIndex - 1].Value) /
							(curveKeys[keyIndex].Position - curveKeys[keyIndex - 1].Position);
						break;
					case CurveTangent.Smooth:
						// The last key has no successor, so Smooth uses the two keys before it. With
						// only two keys it takes the plain slope, as the first key does.
						if (curveKeys.Count == 2)
							goto case CurveTangent.Linear;
						float p0 = curveKeys[keyIndex - 2].Position;
						float p1 = curveKeys[keyIndex - 1].Position;
						float p2 = curveKeys[keyIndex].Position;
						float v0 = curveKeys[keyIndex - 2].Value;
						float v1 = curveKeys[keyIndex - 1].Value;
						float v2 = curveKeys[keyIndex].Value;
						key.TangentIn = ((v1 - v0) * ((p2 - p1) / (p1 - p0)) + (v2 - v1) * ((p1 - p0) / (p2 - p1))) / (p2 - p0);
						break;
				}
				switch (tangentOutType)
				{
					case CurveTangent.Auto:
						key.TangentOut = 0.0f;
						break;
					case CurveTangent.Flat:
						key.TangentOut = 0.0f;
						break;
					case CurveTangent.Linear:
						key.TangentOut =
							(curveKeys[keyIndex].Value - curveKeys[keyIndex - 1].Value) /
							(curveKeys[keyIndex].Position - curveKeys[keyIndex - 1].Position);
						break;
					case CurveTangent.Smooth:
						if (curveKeys.Count == 2)
							goto case CurveTangent.Linear;
						float p0 = curveKeys[keyIndex - 2].Position;
						float p1 = curveKeys[keyIndex - 1].Position;
						float p2 = curveKeys[keyIndex].Position;
						float v0 = curveKeys[keyIndex - 2].Value;
						float v1 = curveKeys[keyIndex - 1].Value;
						float v2 = curveKeys[keyIndex].Value;
						key.TangentOut = ((v1 - v0) * ((p2 - p1) / (p1 - p0)) + (v2 - v1) * ((p1 - p0) / (p2 - p1))) / (p2 - p0);
						break;
				}
			}
			else
			{
				switch (tangentInType)
				{
					case CurveTangent.Auto:
						key.TangentIn = 0.0f;
						break;
					case CurveTangent.Flat:
						key.TangentIn = 0.0f;
						break;
					case CurveTangent.Linear:
						key.TangentIn =
							(curveKeys[keyIndex].Value - curveKeys[keyIndex - 1].Value) /
							(curveKeys[keyIndex].Position - curveKeys[keyIndex - 1].Position);
						break;
					case CurveTangent.Smooth:
						// An interior key takes its Smooth tangent from the neighbours on both
						// sides.
						float p0 = curveKeys[keyIndex - 1].Position;
						float p1 = curveKeys[keyIndex].Position;
						float p2 = curveKeys[keyIndex + 1].Position;
						float v0 = curveKeys[keyIndex - 1].Value;
						float v1 = curveKeys[keyIndex].Value;
						float v2 = curveKeys[keyIndex + 1].Value;
						key.TangentIn = ((v1 - v0) * ((p2 - p1) / (p1 - p0)) + (v2 - v1) * ((p1 - p0) / (p2 - p1))) / (p2 - p0);
						break;
				}
				switch (tangentOutType)
				{
					case CurveTangent.Auto:
						key.TangentOut = 0.0f;
						break;
					case CurveTangent.Flat:
						key.TangentOut = 0.0f;
						break;
					case CurveTangent.Linear:
						key.TangentOut =
							(curveKeys[keyIndex + 1].Value - curveKeys[keyIndex].Value) /
							(curveKeys[keyIndex + 1].Position - curveKeys[keyIndex].Position);
						break;
					case CurveTangent.Smooth:
						float p0 = curveKeys[keyIndex - 1].Position;
						float p1 = curveKeys[keyIndex].Position;
						float p2 = curveKeys[keyIndex + 1].Position;
						float v0 = curveKeys[keyIndex - 1].Value;
						float v1 = curveKeys[keyIndex].Value;
						float v2 = curveKeys[keyIndex + 1].Value;
						key.TangentOut = ((v1 - v0) * ((p2 - p1) / (p1 - p0)) + (v2 - v1) * ((p1 - p0) / (p2 - p1))) / (p2 - p0);
						break;
				}
			}
		}

		#endregion
	}
}
