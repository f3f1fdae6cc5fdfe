/*
 * A 3D point value with arithmetic against Vector3d and scalars, tolerance-based equality,
 * distance, matrix transform, and conversion to 2D and to a vector. Equality compares each axis
 * against the shared static TOL of 1e-10, far tighter than Point2d's 1e-5. The division operators
 * turn each component whose divisor is within 1e-16 of zero into 0 instead of infinity or NaN.
 */
using System;

namespace Grand
{
    public struct Point3d
    {
        public double X, Y, Z;

        /// <summary>
        /// Public and static, so changing it alters every Point3d comparison.
        /// </summary>
        public static double TOL = 1e-10;
        public static Point3d ZERO = new Point3d(0, 0, 0);
        public static Point3d XAxis = new Point3d(1, 0, 0);
        public static Point3d YAxis = new Point3d(0, 1, 0);
        public static Point3d ZAxis = new Point3d(0, 0, 1);
        public Point3d(double A_1, double A_2, double A_3)
        {
            this.X = A_1;
            this.Y = A_2;
            this.Z = A_3;
        }
        public static Point3d operator +(Point3d p, Vector3d v)
        {
            return new Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z);
        }
        public static Vector3d operator -(Point3d p1, Point3d p2)
        {
            return new Vector3d(p1.X - p2.X, p1.Y - p2.Y, p1.Z - p2.Z);
        }
        public static Point3d operator -(Point3d p, Vector3d v)
        {
            return new Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z);
        }

        /// <summary>
        /// Component-wise product, e.g. (1,2,3) * (4,5,6) = (4,10,18).
        /// </summary>
        public static Point3d operator *(Point3d p, Vector3d v)
        {
            return new Point3d(p.X * v.X, p.Y * v.Y, p.Z * v.Z);
        }

        public static Point3d operator *(Point3d p, double z)
        {
            return new Point3d(p.X * z, p.Y * z, p.Z * z);
        }

        public static Point3d operator /(Point3d p, Vector3d v)
        {
            // E.g. (6,4,2) / (3,0,2) gives (2,0,1).
            double z = 0;
            if (Math.Abs(v.Z) > 1e-16)
            {
                z = p.Z / v.Z;
            }
            double y = 0;
            if (Math.Abs(v.Y) > 1e-16)
            {
                y = p.Y / v.Y;
            }
            double x = 0;
            if (Math.Abs(v.X) > 1e-16)
            {
                x = p.X / v.X;
            }
            Point3d s = new Point3d(x, y, z);
            return s;
        }
        public static Point3d operator /(Point3d p, double z)
        {
            // A divisor within 1e-16 of zero yields the origin.
            double z1 = 0;
            if (Math.Abs(z) > 1e-16)
            {
                z1 = p.Z / z;
            }
            double y1 = 0;
            if (Math.Abs(z) > 1e-16)
            {
                y1 = p.Y / z;
            }
            double x1 = 0;
            if (Math.Abs(z) > 1e-16)
            {
                x1 = p.X / z;
            }
            Point3d s = new Point3d(x1, y1, z1);
            return s;

        }
        public static bool operator ==(Point3d p, Point3d v)
        {
            // Every axis must differ by less than TOL; like Point2d, this box test is not
            // transitive.
            return Math.Abs(p.X - v.X) < TOL && Math.Abs(p.Y - v.Y) < TOL && Math.Abs(p.Z - v.Z) < TOL ? true : false;

        }
        public static bool operator !=(Point3d p, Point3d v)
        {
            return !(p == v);
        }
        public bool Equals(Point3d pt)
        {
            // Forwards to ==, so it shares the TOL tolerance.
            return this == pt;
        }
        public double Distance(Point3d pt)
        {
            Vector3d v = pt - this;
            return v.Length();
        }
        public Point3d Transform(Matrax3d m)
        {
            // Uses the Matrax3d point product, so the translation column applies.
            return m * this;
        }
 
        public Point2d To2d()
        {
            // Drops Z with no projection.
            return new Point2d(X, Y);
        }
        public Vector3d ToVector()
        {
            return new Vector3d(X, Y, Z);
        }
        public override string ToString()
        {
            // X, Y and Z joined by commas, with default number formatting.
            return X + "," + Y + "," + Z;
        }
    }
}
