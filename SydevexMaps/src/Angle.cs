/*
 * Holds an angle in degrees, grads or radians. Constructors that take a value normalize it into 0
 * to one full circle. Arithmetic between two angles runs in radians and returns the left operand's
 * units. The two-point constructor yields an azimuth in radians, measured clockwise from +Y.
 */
using System;

namespace Sydevex.Maps
{
	public class Angle
	{
		/// <summary>
		/// Radian defaults, kept by the constructors that take no units.
		/// </summary>
		readonly double circle = Math.PI * 2;
		readonly double r2a = 1;

		public Angle(double value, AngleUnits units)
		{
			Value = value;
			switch (units)
			{
				// r2a converts radians to the unit: Value = radians × r2a.
				case AngleUnits.Degrees: circle = 360; r2a = 57.29577951308232; break;
				case AngleUnits.Grads: circle = 400; r2a = 63.66197723675813; break;
				case AngleUnits.Radians: circle = Math.PI * 2; r2a = 1; break;
			}
			Units = units;
			Normalize();
		}

		public Angle(double value)
		{
			Value = value;
			Normalize();
		}

		public Angle(NetTopologySuite.Geometries.Coordinate p1, NetTopologySuite.Geometries.Coordinate p2)
		{
			var acuteAngle = 0.0;
			// Same Y gives an acute angle of π/2, so two equal points come out as π/2.
			if (p2.Y - p1.Y == 0)
			{
				acuteAngle = PI_OVER_TWO; // = 90 deg 
			}
			else
			{
				acuteAngle = Math.Atan(Math.Abs(p2.X - p1.X) / Math.Abs(p2.Y - p1.Y));
			}

			if ((p2.X - p1.X) >= 0 & (p2.Y - p1.Y) <= 0)
			{
				// E.g. from (0,0) to (1,-1): the acute angle is π/4 and Value is 3π/4 (135°).
				Value = Math.PI - acuteAngle;
			}
			else if ((p2.X - p1.X) < 0 & (p2.Y - p1.Y) <= 0)
			{
				Value = acuteAngle + Math.PI;
			}
			else if ((p2.X - p1.X) < 0 & (p2.Y - p1.Y) >= 0)
			{
				Value = (PI2 - acuteAngle);
			}
			else
			{
				if (acuteAngle == PI2)
				{
					Value = 0;
				}
				else
				{
					Value = acuteAngle;
				}
			}
			Value = Value * r2a;
		}

		const double PI = Math.PI;
		const double PI2 = Math.PI * 2;
		const double PI_OVER_TWO = Math.PI / 2;
		public double Value { get; private set; }
		public double RadValue => Value / r2a;

		public AngleUnits Units { get; private set; }

		private void Normalize()
		{
			while (Value > circle) Value -= circle; while (Value < 0) Value += circle;
		}

		public Angle GetValue(AngleUnits units)
		{
			// The throwaway Angle supplies the target unit's r2a: 90° → π/2 → 100 grads.
			return new Angle(RadValue * new Angle(0, units).r2a, units);
		}

		public static Angle operator +(Angle a, Angle b)
		{
			if (a == null || b == null)
				return null;

			return new Angle(a.RadValue + b.RadValue, AngleUnits.Radians).GetValue(a.Units);
		}
		public static Angle operator -(Angle a, Angle b) => new Angle(a.RadValue - b.RadValue, AngleUnits.Radians).GetValue(a.Units);
		public static Angle operator *(Angle a, double b) => new Angle(a.Value * b, a.Units);
		public static Angle operator /(Angle a, double b) => new Angle(a.Value / b, a.Units);
		/// <summary>
		/// Operators with a plain number work in the angle's own units.
		/// </summary>
		public static Angle operator +(Angle a, double b) => new Angle(a.Value + b, a.Units);
		public static Angle operator -(Angle a, double b) => new Angle(a.Value - b, a.Units);
		public static Angle operator +(double a, Angle b) => new Angle(a + b.Value, b.Units);
		public static Angle operator -(double a, Angle b) => new Angle(a - b.Value, b.Units);

		/// <summary>
		/// Turns an azimuth (from +Y, clockwise) into a CAD angle (from +X, counterclockwise) in radians.
		/// </summary>
		public static Angle TranslateToAutocad(Angle azimuth) => new Angle(PI_OVER_TWO - azimuth.RadValue, AngleUnits.Radians);

		public override string ToString()
		{
			return Value.ToString();
		}
	}
}
