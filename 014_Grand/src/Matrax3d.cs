/*
 * Holds a 4x4 affine transform in sixteen fields stored column by column: the constructor takes
 * values row by row, so V12..V14 are the translation, and ToArray keeps that column-major order.
 * Factory methods build rotations, translations and scalings, and the * operators apply a matrix
 * to 2D and 3D points and vectors or compose two matrices. The product computes only the upper
 * three rows and always writes 0,0,0,1 as the bottom row, so matrices built here stay affine. In a
 * * b, b acts first when the result is applied to a point.
 */
using System;

namespace Grand
{
    public struct Matrax3d
    {
        /// <summary>
        /// Vn is entry n in column-major order: the entry at row r, column c is V(4c + r).
        /// </summary>
        public double V0, V1, V2, V3, V4, V5, V6, V7, V8, V9, V10, V11, V12, V13, V14, V15;

        /// <summary>
        /// The identity, set once by the static constructor; as a public static field it is shared
        /// by every user.
        /// </summary>
        public static Matrax3d Normal;
        static Matrax3d()
        {
            Normal =
             new Matrax3d(
                1, 0, 0, 0,
                0, 1, 0, 0,
                0, 0, 1, 0,
                0, 0, 0, 1);
        }

        /// <summary>
        /// Arguments are written as the matrix rows (m0, m4, m8, m12 is the top row) and stored by
        /// column, so the factory calls below read like ordinary row-major matrices.
        /// </summary>
        public Matrax3d(double m0, double m4, double m8, double m12,
            double m1, double m5, double m9, double m13,
            double m2, double m6, double m10, double m14,
            double m3, double m7, double m11, double m15)
        {
            V0 = m0; V4 = m4; V8 = m8; V12 = m12;
            V1 = m1; V5 = m5; V9 = m9; V13 = m13;
            V2 = m2; V6 = m6; V10 = m10; V14 = m14;
            V3 = m3; V7 = m7; V11 = m11; V15 = m15;
        }
        public double[] ToArray()
        {
            double[] a = new double[16];
            a[0] = V0;
            a[1] = V1;
            a[2] = V2;
            a[3] = V3;
            a[4] = V4;
            a[5] = V5;
            a[6] = V6;
            a[7] = V7;
            a[8] = V8;
            a[9] = V9;
            a[10] = V10;
            a[11] = V11;
            a[12] = V12;
            a[13] = V13;
            a[14] = V14;
            a[15] = V15;
            return a;

        }
        /// <summary>
        /// Maps the direction at angle a (radians) through the linear part only, ignoring
        /// translation, and returns the angle of the mapped direction.
        /// </summary>
        public double TAngle(double a)
        {
            Vector2d v = new Vector2d(Math.Cos(a), Math.Sin(a));
            Vector2d v1 = this * v;
            return v1.Angle();
        }
        public double Zoom()
        {
            // Determinant of the upper-left 2x2 block, the XY area factor. CreateScaled(3,3,1)
            // gives 9 and returns 3; a mirroring matrix's negative determinant is made positive
            // first, and a zero determinant returns 1.
            double z = V0 * V5 - V4 * V1;
            if (z == 0)
                return 1;
            if (z < 0)
                z = -z;
            return Math.Sqrt(z);
        }

        public static Vector2d operator *(Matrax3d m, Vector2d v)
        {
            Vector2d vt = new Vector2d(
                v.X * m.V0 + v.Y * m.V4,
                v.X * m.V1 + v.Y * m.V5);
            return vt;
        }
        public static Point2d operator *(Matrax3d m, Point2d pt)
        {
            // Besides V12 and V13 this adds V3 and V7, bottom-row entries that are zero in every
            // matrix from the factory methods and the product here.
            return new Point2d(
                pt.X * m.V0 + pt.Y * m.V4 + m.V12 + m.V3,
                pt.X * m.V1 + pt.Y * m.V5 + m.V13 + m.V7);
        }
        public static Point3d operator *(Matrax3d m, Point3d pt)
        {
            // Affine map: V3, V7, V11 and V15 are not read, so there is no homogeneous divide.
            return new Point3d(
                pt.X * m.V0 + pt.Y * m.V4 + pt.Z * m.V8 + m.V12,
                pt.X * m.V1 + pt.Y * m.V5 + pt.Z * m.V9 + m.V13,
                pt.X * m.V2 + pt.Y * m.V6 + pt.Z * m.V10 + m.V14
);
        }
        public static Vector3d operator *(Matrax3d m, Vector3d pt)
        {
            // Directions use only the 3x3 linear part; translation does not move them.
            return new Vector3d(
                pt.X * m.V0 + pt.Y * m.V4 + pt.Z * m.V8,
                pt.X * m.V1 + pt.Y * m.V5 + pt.Z * m.V9,
                pt.X * m.V2 + pt.Y * m.V6 + pt.Z * m.V10);
        }
        public static Matrax3d operator *(Matrax3d a, Matrax3d b)
        {
            // E.g. CreateTranslated(t) * CreateScaled(2,2,2) maps p to 2p + t, while the reverse
            // order maps p to 2p + 2t.
            Matrax3d m = new Matrax3d(
              a.V0 * b.V0 + a.V4 * b.V1 + a.V8 * b.V2,
                a.V0 * b.V4 + a.V4 * b.V5 + a.V8 * b.V6,
                a.V0 * b.V8 + a.V4 * b.V9 + a.V8 * b.V10,
                a.V0 * b.V12 + a.V4 * b.V13 + a.V8 * b.V14 + a.V12,

                a.V1 * b.V0 + a.V5 * b.V1 + a.V9 * b.V2,
                a.V1 * b.V4 + a.V5 * b.V5 + a.V9 * b.V6,
                a.V1 * b.V8 + a.V5 * b.V9 + a.V9 * b.V10,
                a.V1 * b.V12 + a.V5 * b.V13 + a.V9 * b.V14 + a.V13,
                a.V2 * b.V0 + a.V6 * b.V1 + a.V10 * b.V2,
                a.V2 * b.V4 + a.V6 * b.V5 + a.V10 * b.V6,
                a.V2 * b.V8 + a.V6 * b.V9 + a.V10 * b.V10,
                a.V2 * b.V12 + a.V6 * b.V13 + a.V10 * b.V14 + a.V14,
                0, 0, 0, 1);

            return m;
        }

        public void Move(double x, double y, double z)
        {
            // Adds directly to the translation column, so the shift happens after the existing
            // transform and in world axes. Multiplying by CreateTranslated on the right would
            // instead shift by the linear part times the offset.
            V12 += x;
            V13 += y;
            V14 += z;

        }


        /// <summary>
        /// Angles are in radians and follow the right-hand rule: CreateRotateX(π/2) takes Y to Z,
        /// CreateRotateY takes Z to X, and CreateRotateZ takes (1,0,0) to (0,1,0).
        /// </summary>
        public static Matrax3d CreateRotateX(double a)
        {
            double co = Math.Cos(a);
            double si = Math.Sin(a);

            Matrax3d m = new Matrax3d(
                1, 0, 0, 0,
                0, co, -si, 0,
                0, si, co, 0,
                0, 0, 0, 1);
            return m;
        }
        public static Matrax3d CreateRotateY(double a)
        {
            double co = Math.Cos(a);
            double si = Math.Sin(a);

            Matrax3d m = new Matrax3d(
                co, 0, si, 0,
                0, 1, 0, 0,
                -si, 0, co, 0,
                0, 0, 0, 1);
            return m;
        }
        public static Matrax3d CreateRotateZ(double a)
        {
            double co = Math.Cos(a);
            double si = Math.Sin(a);

            Matrax3d m = new Matrax3d(
                co, -si, 0, 0,
                si, co, 0, 0,
                0, 0, 1, 0,
                0, 0, 0, 1);
            return m;
        }
        /// <summary>
        /// Axis-angle rotation about an axis through the origin; n is normalized first, so only its
        /// direction counts. With n = (0,0,1) the terms reduce to CreateRotateZ.
        /// </summary>
        public static Matrax3d CreateRotate(Vector3d n, double a)
        {
            Vector3d vn = n.Normal();
            double co = Math.Cos(a);
            double si = Math.Sin(a);
            double x = 1 - co;
            Matrax3d m = new Matrax3d(
                 vn.X * vn.X * x + co, vn.X * vn.Y * x - vn.Z * si, vn.X * vn.Z * x + vn.Y * si, 0,
                 vn.Y * vn.X * x + vn.Z * si, vn.Y * vn.Y * x + co, vn.Y * vn.Z * x - vn.X * si, 0,
                 vn.Z * vn.X * x - vn.Y * si, vn.Z * vn.Y * x + vn.X * si, vn.Z * vn.Z * x + co, 0,
                0, 0, 0, 1);
            return m;
        }
        public static Matrax3d CreateTranslated(Vector3d n)
        {
            Matrax3d m = new Matrax3d(
                1, 0, 0, n.X,
                0, 1, 0, n.Y,
                0, 0, 1, n.Z,
                    0, 0, 0, 1);
            return m;
        }

        public static Matrax3d CreateScaled(double x, double y, double z, Point3d pt)
        {
            // Scales about pt: the last column pt - s * pt keeps pt fixed. E.g. x = 2 and pt.X = 1
            // give an offset of -1, so X = 1 maps to 1 and X = 3 maps to 5.
            Matrax3d m = new Matrax3d(
                x, 0, 0, pt.X - x * pt.X,
                0, y, 0, pt.Y - y * pt.Y,
                0, 0, z, pt.Z - z * pt.Z,
                    0, 0, 0, 1);
            return m;
        }
        public static Matrax3d CreateScaled(double x, double y, double z)
        {
            Matrax3d m = new Matrax3d(
                x, 0, 0, 0,
                0, y, 0, 0,
                0, 0, z, 0,
                    0, 0, 0, 1);
            return m;
        }

        public void RotatedMyX(double a)
        {
            // The axis comes from V0, V4 and V8, the top row as the constructor lays it out. Since
            // this * n is formed, the rotation acts on points before the existing transform.
            Vector3d x = new Vector3d(V0, V4, V8);
            Matrax3d n = Matrax3d.CreateRotate(x, a);
            Matrax3d d = this * n;

            // Copied back field by field to mutate this struct in place; copies held elsewhere
            // stay unchanged. Since the product writes 0,0,0,1 as the bottom row, V3, V7 and V11
            // end up zero.
            this.V0 = d.V0;
            this.V1 = d.V1;
            this.V2 = d.V2;
            this.V3 = d.V3;
            this.V4 = d.V4;
            this.V5 = d.V5;
            this.V6 = d.V6;
            this.V7 = d.V7;
            this.V8 = d.V8;
            this.V9 = d.V9;
            this.V10 = d.V10;
            this.V11 = d.V11;
            this.V12 = d.V12;
            this.V13 = d.V13;
            this.V14 = d.V14;
            this.V15 = d.V15;

        }
        public void RotatedMyY(double a)
        {
            // Same as RotatedMyX, with the axis taken from V1, V5 and V9, the second row.
            Vector3d x = new Vector3d(V1, V5, V9);
            Matrax3d n = Matrax3d.CreateRotate(x, a);
            Matrax3d d = this * n;
            this.V0 = d.V0;
            this.V1 = d.V1;
            this.V2 = d.V2;
            this.V3 = d.V3;
            this.V4 = d.V4;
            this.V5 = d.V5;
            this.V6 = d.V6;
            this.V7 = d.V7;
            this.V8 = d.V8;
            this.V9 = d.V9;
            this.V10 = d.V10;
            this.V11 = d.V11;
            this.V12 = d.V12;
            this.V13 = d.V13;
            this.V14 = d.V14;
            this.V15 = d.V15;

        }
        /// <summary>
        /// Xaxis, Yaxis and Zaxis return the first three columns, the images of unit X, Y and Z
        /// under the linear part.
        /// </summary>
        public Vector3d Xaxis()
        {
            Vector3d v = new Vector3d(V0, V1, V2);
            return v;
        }
        public Vector3d Yaxis()
        {
            Vector3d v = new Vector3d(V4, V5, V6);
            return v;
        }
        public Vector3d Zaxis()
        {
            Vector3d v = new Vector3d(V8, V9, V10);
            return v;
        }
    }
}
