/*
 * Computes a course angle in degrees from one 2D vector to another, reading X and Y as angles in
 * degrees. Identical points give 0, a few fixed cases give 180 or 360, and all other pairs go
 * through spherical trigonometry.
 */
using SelnoTix.Utility.ASGeometry.Primitives;
using System;

namespace SelnoTix.Utility.ASGeometry.Angle
{
	/// <summary>
	/// Responsible for calculation of course between two 2D-vectors
	/// </summary>
	[Serializable]
	public class AS2DCourseCalculator
	{
		/// <summary>
		/// Calculates the course between a point and another
		/// </summary>
		/// <param name="fromVector"></param>
		/// <param name="toVector"></param>
		/// <returns></returns>
		public static double CalculateCourse(ASVector2 fromVector, ASVector2 toVector)
		{
			double res = 0.0;
			double d;
			try
			{
				// Only exact equality gives 0; points that differ only slightly take the
				// trigonometric path.
				if ((fromVector.X == toVector.X) && 
					(fromVector.Y == toVector.Y))
				{
					res = 0.0;
				}
				else if (Math.Abs(fromVector.X) == 90)
				{
					if (fromVector.X > 0)
					{
						res = 180;
					}
					else
					{
						res = 360;
					}
				}
				else if ((Math.Abs(fromVector.Y - toVector.Y) < 0.0001) && 
					(fromVector.X > toVector.X))
				{
					res = 180;
				}
				else if ((Math.Abs(fromVector.Y - toVector.Y) < 0.0001) && 
					(toVector.X > fromVector.X))
				{
					res = 360;
				}
				else
				{
					var v0 = 0.017453292519943295*fromVector.X;
					var v1 = 0.017453292519943295*fromVector.Y;
					var v2 = 0.017453292519943295*toVector.X;
					var v3 = 0.017453292519943295*toVector.Y;

					// d is the central angle between the points by the spherical law of cosines,
					// with X in the sine and cosine terms.
					d = Math.Acos(Math.Sin(v0)*Math.Sin(v2) + Math.Cos(v0)*Math.Cos(v2)*Math.Cos(v1 - v3));
					// The sign of the Y difference picks the half-circle; the else branch mirrors
					// the angle to 2π minus it.
					if (Math.Sin(v3 - v1) < 0)
					{
						res = Math.Acos((Math.Sin(v2) - Math.Sin(v0)*Math.Cos(d))/(Math.Sin(d)*Math.Cos(v0)));
					}
					else
					{
						double tmp = Math.Acos((Math.Sin(v2) - Math.Sin(v0)*Math.Cos(d))/(Math.Sin(d)*Math.Cos(v0)));
						res = (2*Math.PI) - tmp;
					}
					// Converts radians to degrees and subtracts from 360, so π/2 gives 270.
					res = 360 - (res*(180/Math.PI));
				}


				return res;
			}
			catch (Exception e)
			{
				// Any exception is rethrown wrapped, keeping the original as its inner exception.
				throw new ASGeometryCalculationException("Error in AS2DCourseCalculator.CalculateCourse", e);
			}

		}

	}
}
