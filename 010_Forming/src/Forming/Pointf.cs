/*
 * Holds 2D float geometry as two structs, where subtracting two points gives a Vectorf and adding
 * or subtracting a Vectorf moves a point. The vector carries the arithmetic: dot product (*),
 * cross product (%), scaling, rotation, normalisation and angle. Points convert to
 * System.Drawing.PointF implicitly and back explicitly, so they can be passed straight to GDI+
 * calls.
 */
using System;
using System.Drawing;

namespace Forming
{
    /// <summary>
    /// Single-precision point of the drawing (world units, Y up).
    /// </summary>
    public struct Pointf
    {
        public float X;
        public float Y;

        public static Pointf Zero = new Pointf(0, 0);

        public Pointf(float x, float y)
        {
            X = x;
            Y = y;
        }

        public static Vectorf operator -(Pointf a, Pointf b)
        {
            return new Vectorf(a.X - b.X, a.Y - b.Y);
        }
        public static Pointf operator +(Pointf p, Vectorf v)
        {
            return new Pointf(p.X + v.X, p.Y + v.Y);
        }
        public static Pointf operator -(Pointf p, Vectorf v)
        {
            return new Pointf(p.X - v.X, p.Y - v.Y);
        }
        public static bool operator ==(Pointf a, Pointf b)
        {
            // Compares exactly, with no tolerance, so a point with a NaN coordinate is never equal
            // to itself.
            return a.X == b.X && a.Y == b.Y;
        }
        public static bool operator !=(Pointf a, Pointf b)
        {
            return !(a == b);
        }
        public override bool Equals(object obj)
        {
            return obj is Pointf && (Pointf)obj == this;
        }
        public override int GetHashCode()
        {
            // XOR makes (a,b) and (b,a) hash alike, which costs only collisions, not correctness.
            return X.GetHashCode() ^ Y.GetHashCode();
        }
        public static implicit operator PointF(Pointf p)
        {
            return new PointF(p.X, p.Y);
        }
        public static explicit operator Pointf(PointF p)
        {
            return new Pointf(p.X, p.Y);
        }
        public override string ToString()
        {
            return X + "," + Y;
        }
    }

    /// <summary>
    /// Single-precision vector; R90 turns counter-clockwise, Angle is in [0, 2π).
    /// </summary>
    public struct Vectorf
    {
        public float X;
        public float Y;

        public Vectorf(float x, float y)
        {
            X = x;
            Y = y;
        }

        /// <summary>
        /// Turns a quarter turn counter-clockwise: (1,0) becomes (0,1), and (0,1) becomes (-1,0).
        /// </summary>
        public Vectorf R90 { get { return new Vectorf(-Y, X); } }

        public float Length()
        {
            // The squares are summed in double, so large components such as 1e20f do not overflow
            // float before the root is taken.
            return (float)Math.Sqrt((double)X * X + (double)Y * Y);
        }
        /// <summary>
        /// Unit vector; the zero vector stays zero.
        /// </summary>
        public Vectorf Normal()
        {
            float l = Length();
            // Returning the zero vector itself avoids dividing by zero, which would give NaN
            // components.
            return l == 0 ? this : new Vectorf(X / l, Y / l);
        }
        public float Angle()
        {
            double a = Math.Atan2(Y, X);
            // Atan2 returns values in (-π, π], and negatives are shifted up: (0,-1) gives -π/2,
            // which becomes 3π/2.
            return (float)(a < 0 ? a + 2 * Math.PI : a);
        }
        /// <summary>
        /// +1 when v turns counter-clockwise from this vector, -1 clockwise, 0 collinear.
        /// </summary>
        public int Position(Vectorf v)
        {
            float c = this % v;
            // With this = (1,0) and v = (0,1), the cross product is 1, so the result is 1;
            // swapping the two gives -1.
            return c > 0 ? 1 : c < 0 ? -1 : 0;
        }
        public Vectorf Rotate(double angle)
        {
            double co = Math.Cos(angle), si = Math.Sin(angle);
            // Rotates counter-clockwise by angle in radians, with the trigonometry done in double
            // and the result rounded back to float.
            return new Vectorf((float)(X * co - Y * si), (float)(X * si + Y * co));
        }
        /// <summary>
        /// -1 when text running along v would read upside down (pointing left, or straight down).
        /// </summary>
        public static int Reading(Vectorf v)
        {
            v = v.Normal();
            // Traced on unit vectors: (1,0) gives 1, (-1,0) gives -1, (0,1) gives 1 and (0,-1)
            // gives -1; a vector with X exactly 0 takes the second test.
            if (v.X > 0)
                return v.Y < -0.9986f ? -1 : 1;
            return v.Y > 0.9986f ? 1 : -1;
        }

        public static Vectorf operator *(Vectorf v, float f)
        {
            return new Vectorf(v.X * f, v.Y * f);
        }
        public static Vectorf operator *(float f, Vectorf v)
        {
            return new Vectorf(v.X * f, v.Y * f);
        }
        /// <summary>
        /// Dot product.
        /// </summary>
        public static float operator *(Vectorf a, Vectorf b)
        {
            return a.X * b.X + a.Y * b.Y;
        }
        /// <summary>
        /// Cross product.
        /// </summary>
        public static float operator %(Vectorf a, Vectorf b)
        {
            // Positive when b lies counter-clockwise of a: (1,0) % (0,1) = 1.
            return a.X * b.Y - a.Y * b.X;
        }
        public static Vectorf operator /(Vectorf v, float f)
        {
            return new Vectorf(v.X / f, v.Y / f);
        }
        public static Vectorf operator +(Vectorf a, Vectorf b)
        {
            return new Vectorf(a.X + b.X, a.Y + b.Y);
        }
        public static Vectorf operator -(Vectorf a, Vectorf b)
        {
            return new Vectorf(a.X - b.X, a.Y - b.Y);
        }
        public static Vectorf operator -(Vectorf v)
        {
            return new Vectorf(-v.X, -v.Y);
        }
        public override string ToString()
        {
            return X + "," + Y;
        }
    }
}
