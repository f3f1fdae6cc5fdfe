/*
 * Holds a two-dimensional vector as plain X and Y doubles, with the arithmetic, length, angle and
 * rotation helpers that geometry code builds on. The * operator scales when given a double and
 * takes the dot product when given a second vector, and % gives the scalar cross product.
 * Angle(Vector2d) and Position are built from those two operators. Rotate45 and Rotate(angle) both
 * end in Rotate(co, si), so the rotation formula sits in one place. Every method returns a new
 * value and leaves the receiver unchanged.
 */
using System;

namespace Grand
{
    /// <summary>
    /// 2D vector. Rotate90 turns counterclockwise; Angle() is in [0, 2π).
    /// </summary>
    public struct Vector2d
    {
        public double X;
        public double Y;

        public static Vector2d XAxis = new Vector2d(1, 0);
        public static Vector2d YAxis = new Vector2d(0, 1);
        /// <summary>
        /// The angle constructor makes these unit vectors: Angle45 is (cos π/4, sin π/4), about
        /// (0.7071, 0.7071), and Angle135 is about (-0.7071, 0.7071).
        /// </summary>
        public static Vector2d Angle45 = new Vector2d(Math.PI / 4);
        public static Vector2d Angle135 = new Vector2d(3 * Math.PI / 4);

        public Vector2d(double x, double y)
        {
            X = x;
            Y = y;
        }
        /// <summary>
        /// Unit vector at the given angle in radians.
        /// </summary>
        public Vector2d(double angle)
        {
            // The angle is measured counterclockwise from +X, so π/2 gives about (0, 1); X is then
            // a tiny rounding residue rather than exactly 0.
            X = Math.Cos(angle);
            Y = Math.Sin(angle);
        }

        public double Length()
        {
            return Math.Sqrt(X * X + Y * Y);
        }
        public double LengthSqrd()
        {
            return X * X + Y * Y;
        }
        /// <summary>
        /// Unit vector; the zero vector stays zero.
        /// </summary>
        public Vector2d Normal()
        {
            // Only an exact zero length skips the division, which would otherwise give NaN; a very
            // short nonzero vector is still scaled to unit length.
            double l = Length();
            return l == 0 ? this : new Vector2d(X / l, Y / l);
        }
        public double Angle()
        {
            // Atan2 gives (-π, π], and negative results are shifted up by 2π, so (0, -1) gives
            // -π/2 and then 3π/2.
            double a = Math.Atan2(Y, X);
            if (a < 0)
                a += 2 * Math.PI;
            // A tiny negative angle plus 2π can round to exactly 2π, so that case is folded to 0
            // to keep the range half-open.
            return a >= 2 * Math.PI ? 0 : a;
        }
        /// <summary>
        /// The angle between the two directions, in [0, π].
        /// </summary>
        public double Angle(Vector2d v)
        {
            double l = Length() * v.Length();
            // If either vector is zero the angle is undefined, so 0 is returned instead of
            // dividing by zero.
            if (l == 0)
                return 0;
            // Rounding can push the cosine just past ±1, where Acos gives NaN, hence the clamp.
            // For (1, 0) and (0, 2), l is 2, c is 0 and the result is π/2.
            double c = (this * v) / l;
            return Math.Acos(Math.Max(-1, Math.Min(1, c)));
        }
        public Vector2d Rotate90()
        {
            // Swapping and negating gives an exact quarter turn, so (1, 0) becomes (0, 1) and (0,
            // 1) becomes (-1, 0), with none of the rounding Rotate(π/2) would add.
            return new Vector2d(-Y, X);
        }
        public Vector2d Rotate45()
        {
            return Rotate(Math.PI / 4);
        }
        /// <summary>
        /// The reversed vector.
        /// </summary>
        public Vector2d R()
        {
            return new Vector2d(-X, -Y);
        }
        public Vector2d Rotate(double angle)
        {
            return Rotate(Math.Cos(angle), Math.Sin(angle));
        }
        public Vector2d Rotate(double co, double si)
        {
            // This is the usual rotation matrix with the cosine and sine passed in, so a caller
            // rotating many vectors by one angle computes them once.
            return new Vector2d(X * co - Y * si, X * si + Y * co);
        }
        /// <summary>
        /// 1 when v lies counterclockwise of this, -1 clockwise, 0 when parallel.
        /// </summary>
        public int Position(Vector2d v)
        {
            // The sign is compared with exact zero, so nearly parallel vectors still give 1 or -1.
            // XAxis.Position(YAxis) gives 1*1 - 0*0 = 1.
            double c = this % v;
            return c > 0 ? 1 : c < 0 ? -1 : 0;
        }
        /// <summary>
        /// 1 for directions that read left to right or bottom to top, else -1.
        /// </summary>
        public static int Reading(Vector2d n)
        {
            // Vectors with positive X give 1 unless nearly straight down, so (0.05, -0.9987) gives
            // -1. Vectors with X of 0 or less give 1 only when nearly straight up: (0, 1) gives 1
            // and (-1, 0) gives -1.
            if (n.X > 0)
                return n.Y < -0.9986 ? -1 : 1;
            return n.Y > 0.9986 ? 1 : -1;
        }
        public int Reading()
        {
            return Reading(this);
        }
        public Vector3d To3d()
        {
            return new Vector3d(X, Y, 0);
        }

        public static Vector2d operator *(Vector2d v, double d)
        {
            return new Vector2d(v.X * d, v.Y * d);
        }
        /// <summary>
        /// Dot product.
        /// </summary>
        public static double operator *(Vector2d a, Vector2d b)
        {
            return a.X * b.X + a.Y * b.Y;
        }
        /// <summary>
        /// Cross product (z component).
        /// </summary>
        public static double operator %(Vector2d a, Vector2d b)
        {
            // The result is positive when b turns counterclockwise from a, which Position relies
            // on.
            return a.X * b.Y - a.Y * b.X;
        }
        public static Vector2d operator /(Vector2d v, double d)
        {
            return new Vector2d(v.X / d, v.Y / d);
        }
        public static Vector2d operator +(Vector2d a, Vector2d b)
        {
            return new Vector2d(a.X + b.X, a.Y + b.Y);
        }
        public static Vector2d operator -(Vector2d a, Vector2d b)
        {
            return new Vector2d(a.X - b.X, a.Y - b.Y);
        }
        public static Vector2d operator -(Vector2d v)
        {
            return new Vector2d(-v.X, -v.Y);
        }
        public static explicit operator Vector2d(Vectorf v)
        {
            return new Vector2d(v.X, v.Y);
        }

        public override string ToString()
        {
            return X + "," + Y;
        }
    }
}
