/*
 * Models an infinite 3D line as a point and a direction, built from two points, from a point and a
 * vector, or as the meeting line of two planes. Intersections with a plane or another line solve
 * for a parameter t and return Point + Vector * t. In degenerate cases the origin comes back, and
 * for the plane test a false flag as well.
 */
using System;

namespace Grand
{
    public struct Line3d
    {
        public Point3d Point;
        public Vector3d Vector;
        //form pt normal
        public Line3d(Line3d p1, Line3d p2)
        {
            // Point starts at the origin so it is set even when the planes are parallel and the
            // solve below is skipped.
            this.Point = default(Point3d);
            Vector3d AA = p1.Vector;
            Vector3d BB = p2.Vector;
            Vector = AA % BB;
            if (Vector.Length() >= TOL)
            {

                // Each argument is read as a plane N · X + D = 0, with N its Vector and its Point
                // on the plane; D1 and D2 are those constants.
                double D1 = -(AA.X * p1.Point.X + AA.Y * p1.Point.Y + AA.Z * p1.Point.Z);
                double D2 = -(BB.X * p2.Point.X + BB.Y * p2.Point.Y + BB.Z * p2.Point.Z);

                // Sets to zero the first coordinate whose direction component exceeds TOL, since
                // the line must cross that coordinate plane. It then solves the two plane
                // equations for the other two coordinates, dividing by that component. E.g. planes
                // Z = 0 (AA (0,0,1) at the origin) and X = 1 (BB (1,0,0) at (1,0,0)) give D1 0 and
                // D2 -1; with AA % BB equal to (0,1,0), the Y branch gives Point (1,0,0).
                if (Math.Abs(Vector.X) > TOL)
                {
                    this.Point.X = 0;
                    this.Point.Y = (D2 * AA.Z - D1 * BB.Z) / Vector.X;
                    this.Point.Z = (D1 * BB.Y - D2 * AA.Y) / Vector.X;
                }
                else if (Math.Abs(Vector.Y) > TOL)
                {
                    this.Point.X = (D1 * BB.Z - D2 * AA.Z) / Vector.Y;
                    this.Point.Y = 0;
                    this.Point.Z = (D2 * AA.X - D1 * BB.X) / Vector.Y;
                }
                else
                {
                    this.Point.X = (D2 * AA.Y - D1 * BB.Y) / Vector.Z;
                    this.Point.Y = (D1 * BB.X - D2 * AA.X) / Vector.Z;
                    this.Point.Z = 0;
                }

            }
            // Normalized only after the solve, which divides by the raw components.
            Vector = Vector.Normal();
        }
        public Line3d(Point3d sp, Point3d ep)
        {
            Point = sp;
            Vector = (ep - sp).Normal();
        }
        public Line3d(Point3d pt, Vector3d v)
        {

            Point = pt;
            Vector = v.Normal();
        }
        public Line3d(Vector3d v, Point3d pt)
        {

            Point = pt;
            Vector = v;
        }
        public double Distance(Point3d pt)
        {
            Vector3d v1 = pt - Point;
            return Vector * v1;
        }
        public static double TOL = 1e-10;

        public Point3d Intersection(Vector3d normal, Point3d planePoint, ref bool bResult)
        {
            bResult = true;
            Vector3d vD = planePoint.ToVector();
            // w completes the plane equation normal * X + w = 0 so that planePoint lies on it. n
            // is that equation at Point, and d is its change per unit step along Vector.
            double w = normal * vD * -1;

            Vector3d v1 = Point.ToVector();
            double n = normal * v1 + w;
            double d = normal * Vector;
            Point3d iPoint;
            // The line runs parallel to the plane here: it either lies in it (Point returned,
            // bResult stays true) or misses it (origin returned, bResult false).
            if (Math.Abs(d) < TOL)
            {
                if (Math.Abs(n) < TOL)
                {
                    iPoint = this.Point;
                    return iPoint;
                }
                else
                {
                    bResult = false;
                    iPoint = default(Point3d);
                    return iPoint;
                }
            }
            else
            {
                // q = -n / d is the step that zeroes the plane equation. E.g. normal (0,0,1),
                // planePoint (0,0,5), Point at the origin and Vector (0,0,1) give w -5, n -5, d 1,
                // q 5, and the result (0,0,5).
                double q = -n / d;
                Vector3d v = this.Vector * q;
                iPoint = this.Point + v;
            }
            return iPoint;
        }
        /// <summary>
        /// 返回线到线的交点
        /// </summary>
        /// <param name="otherLine">线</param>
        /// <returns>交点</returns>  
        public Point3d Intersection(Line3d otherLine)
        {
            // Solves for this line's parameter in the XY projection, falling back to XZ and then
            // YZ when that projection's determinant of the two directions is within TOL of zero.
            // The other line's parameter is not computed.
            double paramFirst;
            if (Math.Abs(Vector.Y * otherLine.Vector.X - Vector.X * otherLine.Vector.Y) > TOL)
            {

                // E.g. Point (0,0,0), Vector (1,0,0) against Point (2,-1,0), Vector (0,1,0): the
                // determinant is -1, the numerator -2, the parameter 2, and the result (2,0,0).
                paramFirst =
                (
                    -Point.Y * otherLine.Vector.X +
                    otherLine.Point.Y * otherLine.Vector.X +
                    otherLine.Vector.Y * Point.X -
                    otherLine.Vector.Y * otherLine.Point.X
                )
                /
                (
                    Vector.Y * otherLine.Vector.X -
                    Vector.X * otherLine.Vector.Y
                );

            }
            else if (Math.Abs(-Vector.X * otherLine.Vector.Z + Vector.Z * otherLine.Vector.X) > TOL)
            {

                paramFirst =
                -
                (
                    -otherLine.Vector.Z * Point.X +
                    otherLine.Vector.Z * otherLine.Point.X +
                    otherLine.Vector.X * Point.Z -
                    otherLine.Vector.X * otherLine.Point.Z
                )
                /
                (
                    -Vector.X * otherLine.Vector.Z +
                    Vector.Z * otherLine.Vector.X
                );
            }
            else if (Math.Abs(-Vector.Z * otherLine.Vector.Y + Vector.Y * otherLine.Vector.Z) > TOL)
            {

                paramFirst =
                (
                    Point.Z * otherLine.Vector.Y -
                    otherLine.Point.Z * otherLine.Vector.Y -
                    otherLine.Vector.Z * Point.Y +
                    otherLine.Vector.Z * otherLine.Point.Y
                )
                /
                (
                    -Vector.Z * otherLine.Vector.Y +
                    Vector.Y * otherLine.Vector.Z
                );
            }
            else
            {

                // The three determinants are the components of the directions' cross product, so
                // reaching here means the lines are parallel; the origin is returned.
                return new Point3d();
            }

            Vector3d v = this.Vector * paramFirst;
            return this.Point + v;
        }
    }
}
