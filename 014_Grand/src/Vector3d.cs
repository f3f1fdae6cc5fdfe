/*
 * Holds a three-dimensional vector of X, Y and Z doubles with the same arithmetic as Vector2d,
 * except that % returns the full cross product vector. Rotate and Transform both multiply by a
 * Matrax3d; Rotate first builds the matrix from an axis and an angle. Equality compares components
 * within Point3d.TOL, and Equals goes through that same test.
 */
using System;

namespace Grand
{
    public struct Vector3d
    {
        public double X, Y, Z;

        public static Vector3d XAxis = new Vector3d(1, 0, 0);
        public static Vector3d YAxis = new Vector3d(0, 1, 0);
        public static Vector3d ZAxis = new Vector3d(0, 0, 1);

        public Vector3d(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public double Length()
        {
            return Math.Sqrt(X * X + Y * Y + Z * Z);
        }
        public double LengthSqrd()
        {
            return X * X + Y * Y + Z * Z;
        }
        /// <summary>
        /// Unit vector; the zero vector stays zero.
        /// </summary>
        public Vector3d Normal()
        {
            // Only an exact zero length skips the division; any nonzero vector, however short,
            // comes back with length 1.
            double l = Length();
            return l == 0 ? this : new Vector3d(X / l, Y / l, Z / l);
        }
        public Vector3d R()
        {
            return new Vector3d(-X, -Y, -Z);
        }
        /// <summary>
        /// Rotation about an axis through the origin, angle in radians.
        /// </summary>
        public Vector3d Rotate(Vector3d axis, double angle)
        {
            // A new matrix is built on every call. Rotating many vectors by one axis and angle
            // gives the same result if CreateRotate is called once and Transform is applied to
            // each vector.
            return Matrax3d.CreateRotate(axis, angle) * this;
        }
        /// <summary>
        /// The angle between the two directions, in [0, π].
        /// </summary>
        public double Angle(Vector3d v)
        {
            double l = Length() * v.Length();
            // If either vector is zero the angle is undefined, so 0 is returned rather than
            // dividing by zero.
            if (l == 0)
                return 0;
            // The clamp keeps rounding past ±1 away from Acos, which would give NaN. For (1, 0, 0)
            // and (1, 1, 0), c is 1/√2 and the result is π/4.
            double c = (this * v) / l;
            return Math.Acos(Math.Max(-1, Math.Min(1, c)));
        }
        public Vector2d To2d()
        {
            // Z is dropped without projecting along any other direction.
            return new Vector2d(X, Y);
        }
        /// <summary>
        /// The linear part only: a direction is not translated.
        /// </summary>
        public Vector3d Transform(Matrax3d m)
        {
            return m * this;
        }

        public static Vector3d operator *(Vector3d v, double d)
        {
            return new Vector3d(v.X * d, v.Y * d, v.Z * d);
        }
        /// <summary>
        /// Dot product.
        /// </summary>
        public static double operator *(Vector3d a, Vector3d b)
        {
            return a.X * b.X + a.Y * b.Y + a.Z * b.Z;
        }
        /// <summary>
        /// Cross product.
        /// </summary>
        public static Vector3d operator %(Vector3d a, Vector3d b)
        {
            // The cross product is right-handed: XAxis % YAxis gives (0*0 - 0*1, 0*0 - 1*0, 1*1 -
            // 0*0) = (0, 0, 1), which is ZAxis.
            return new Vector3d(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);
        }
        public static Vector3d operator /(Vector3d v, double d)
        {
            return new Vector3d(v.X / d, v.Y / d, v.Z / d);
        }
        public static Vector3d operator +(Vector3d a, Vector3d b)
        {
            return new Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        }
        public static Vector3d operator -(Vector3d a, Vector3d b)
        {
            return new Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        }
        public static Vector3d operator -(Vector3d v)
        {
            return new Vector3d(-v.X, -v.Y, -v.Z);
        }
        /// <summary>
        /// Per-component tolerance of Point3d.TOL.
        /// </summary>
        public static bool operator ==(Vector3d a, Vector3d b)
        {
            // Each component must differ by strictly less than Point3d.TOL, so the test is not
            // transitive: a close to b and b close to c does not make a close to c.
            return Math.Abs(a.X - b.X) < Point3d.TOL && Math.Abs(a.Y - b.Y) < Point3d.TOL && Math.Abs(a.Z - b.Z) < Point3d.TOL;
        }
        public static bool operator !=(Vector3d a, Vector3d b)
        {
            return !(a == b);
        }
        public override bool Equals(object obj)
        {
            return obj is Vector3d && (Vector3d)obj == this;
        }
        public override int GetHashCode()
        {
            return X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode();
        }
        public override string ToString()
        {
            return X + "," + Y + "," + Z;
        }
    }
}
