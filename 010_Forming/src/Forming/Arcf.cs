/*
 * Represents a circular arc by its center, radius, and start and end angles in radians, swept from
 * start to end with the end wrapped above the start. It can be built directly or from two end
 * points and a bulge, and it derives the sweep, midpoint, bulge and points on the arc from the
 * angles. Bounds and intersection queries convert to Arith.Arc2d in double precision and convert
 * the results back to float.
 */
using System;
using Arith;

namespace Forming
{
    public struct Arcf
    {
        public Pointf Center;
        public float Radius;
        public float SAngle;
        public float EAngle;
        static readonly float Tolerance = 8.881784e-16f;
        public Arcf(Pointf cpt, float r, float sa, float ea)
        {
            Center = cpt;
            Radius = r;
            SAngle = sa;
            EAngle = ea;
        }
        public Arcf(Pointf sp, Pointf ep, float bulge)
        {

            // A negative bulge is handled by swapping the end points and using its absolute value,
            // so the rest of the constructor only sees a positive bulge. A zero bulge divides by
            // zero when the center is computed.
            if (bulge < 0)
            {
                Pointf swap = sp;
                sp = ep;
                ep = swap;
                bulge = -1 * bulge;
            }

            // Compute the center.
            var segment = (ep - sp) * 0.5f;
            var pv = (-segment.R90) * bulge; //perpendicular vector
            var temp1 = (segment + pv) * 0.5f;
            var temp2 = temp1.R90 / bulge;
            var temp3 = temp1 + temp2;
            Center = sp + temp3;

            // Radius. Use one of them; they should be the same
            // (within rounding error)
            this.Radius = temp3.Length();

            // Start angle.
            SAngle = (sp - Center).Angle();

            // End angle.
            EAngle = (ep - Center).Angle();

        }
        public float TotalAngle
        {
            get
            {
                float eangle = EAngle;
                // Equal angles give a sweep of zero, not a full circle; SAngle 0.5 and EAngle 2.0
                // give 1.5 without wrapping.
                while (eangle < SAngle)
                    eangle += MathUtil.PI2;

                eangle = eangle - SAngle;
                return eangle;
            }
        }
        public bool ContainsAngle(double angle)
        {
            angle = MathUtil.NormalizeAngleTwoPi(angle);
            double sa = MathUtil.NormalizeAngleTwoPi(SAngle);
            double ea = MathUtil.NormalizeAngleTwoPi(EAngle);

            // When the normalized start exceeds the end, the arc crosses angle zero. For example,
            // with start 5.5 and end 0.5, an angle of 0.2 is accepted and 3.0 is not.
            if (sa <= ea)
            {
                return (angle >= sa - Tolerance && angle <= ea + Tolerance);
            }
            else
            {
                return (angle >= 0 && angle <= ea + Tolerance)
                    || (angle >= sa - Tolerance && angle <= 2 * Math.PI);
            }

        }
        public Pointf GetPointAtAngle(float angle)
        {
            return new Pointf(
                (float)(Center.X + Radius * Math.Cos(angle)),
                (float)(Center.Y + Radius * Math.Sin(angle)));
        }
        public Pointf StartPoint
        {
            get
            {
                return GetPointAtAngle(SAngle);
            }
        }
        public Pointf EndPoint
        {
            get
            {
                return GetPointAtAngle(EAngle);
            }
        }
        public Pointf MidPoint
        {
            get
            {
                return GetPointAtAngle(MidAngle);
            }
        }
        public float MidAngle
        {
            get
            {
                float eangle = EAngle;
                while (eangle < SAngle)
                {
                    eangle += MathUtil.PI2;
                }

                // The result is not normalized and can lie above the usual angle range when the
                // end was wrapped.
                eangle = (eangle - SAngle) / 2;

                return SAngle + eangle;
            }
        }
        public double GetBulge()
        {
            // A half-circle sweep of pi gives tan(pi/4) = 1.
            return Math.Tan(TotalAngle / 4);
        }
        public Boundf GetBound()
        {
            var cir = new Arith.Arc2d(new Arith.Point2d(Center.X, Center.Y), Radius, SAngle, EAngle);
            var b = cir.GetBounds();

            return new Boundf((float)b.X1, (float)b.Y1, (float)b.X2, (float)b.Y2);
        }
        public int Intersect(Boundf box)
        {
            var cir = new Arith.Arc2d(new Arith.Point2d(Center.X, Center.Y), Radius, SAngle, EAngle);

            var b = new Arith.Bounds2d(box.MinX, box.MinY, box.MaxX, box.MaxY);

            return cir.Intersect(b);
        }
        public Pointf[] Intersections(Pointf sp, Vectorf v)
        {
            var cir = new Arith.Arc2d(new Arith.Point2d(Center.X, Center.Y), Radius, SAngle, EAngle);
            var pts = cir.Intersection(new Arith.Point2d(sp.X, sp.Y), new Arith.Vector2d(v.X, v.Y));

            // A null result from Arith passes through as null; otherwise each point is narrowed to
            // float.
            if (pts == null) return null;

            var ret = new Pointf[pts.Length];
            for (int i = 0; i < pts.Length; i++)
            {
                ret[i] = new Pointf((float)pts[i].X, (float)pts[i].Y);
            }

            return ret;
        }
    }
}
