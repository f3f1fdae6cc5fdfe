/*
 * Keeps an integer axis-aligned rectangle as a min corner (X1,Y1) and a max corner (X2,Y2), which
 * Add grows one point at a time. Intersect classifies another box as disjoint, enclosed or
 * overlapping. IntersectLine applies that test to a segment's bounding box, then refines the
 * overlapping case with Position's cross-product sign at two opposite corners. Equality and
 * hashing compare all four coordinates.
 */
using System;
using System.Drawing;

namespace Snow
{
    struct Bounds
    {
        /// <summary>
        /// The min corner is set to int.MaxValue and the max corner to int.MinValue, so IsEmpty is
        /// true and the first Add sets every coordinate to that point.
        /// </summary>
        public static readonly Bounds Infinity = new Bounds(int.MaxValue, int.MinValue);

        private int X1;
        private int Y1;
        private int X2;
        private int Y2;

        /// <summary>
        /// Seeds both min coordinates with x and both max coordinates with y; only Infinity uses
        /// it.
        /// </summary>
        private Bounds(int x, int y)
        {
            X1 = Y1 = x;
            X2 = Y2 = y;
        }

        public Bounds(Point pt)
        {
            X1 = X2 = pt.X;
            Y1 = Y2 = pt.Y;
        }

        /// <summary>
        /// Starts as the single point spt and then widens to include ept, so the corners come out
        /// ordered whichever way the two points are given.
        /// </summary>
        public Bounds(Point spt, Point ept)
        {
            X1 = X2 = spt.X;
            Y1 = Y2 = spt.Y;
            Add(ept);
        }

        public void Add(Point pt)
        {
            if (X1 > pt.X) X1 = pt.X;
            if (X2 < pt.X) X2 = pt.X;
            if (Y1 > pt.Y) Y1 = pt.Y;
            if (Y2 < pt.Y) Y2 = pt.Y;
        }

        public Point Core
        {
            // Integer division rounds the half-size toward zero: X1=0, X2=5 gives Width 5 and a
            // centre X of 0+2=2.
            get { return new Point(X1 + Width / 2, Y1 + Height / 2); }
        }

        public static bool operator !=(Bounds left, Bounds right)
        {
            return left.X1 != right.X1 || left.Y1 != right.Y1 ||
                left.X2 != right.X2 || left.Y2 != right.Y2;
        }

        public static bool operator ==(Bounds left, Bounds right)
        {
            return left.X1 == right.X1 && left.Y1 == right.Y1 &&
                left.X2 == right.X2 && left.Y2 == right.Y2;
        }

        public int Height
        {
            get { return Y2 - Y1; }
        }

        public int Width
        {
            get { return X2 - X1; }
        }

        public bool IsEmpty
        {
            // True only when a max coordinate is below its min, as in Infinity; a single point has
            // zero width and height but is not empty.
            get { return X2 < X1 || Y2 < Y1; }
        }

        /// <summary>
        /// The setters move only the min corner and leave X2/Y2 alone, so setting X or Y changes
        /// Width or Height.
        /// </summary>
        public int X
        {
            get { return X1; }
            set { X1 = value; }
        }

        public int Y
        {
            get { return Y1; }
            set { Y1 = value; }
        }

        public bool Contains(Point pt)
        {
            // Edges are inclusive, so points on the border count as inside.
            return pt.X >= X1 && pt.X <= X2 && pt.Y >= Y1 && pt.Y <= Y2;
        }

        public override bool Equals(object obj)
        {
            return obj is Bounds && (Bounds)obj == this;
        }

        public override int GetHashCode()
        {
            // XOR of the four coordinates; equal boxes always hash alike, though distinct boxes
            // can collide.
            return X1 ^ Y1 ^ X2 ^ Y2;
        }

        /// <summary>
        /// Returns 0 when the boxes are disjoint, 1 when box lies wholly inside this one, and 2 for
        /// any other overlap, including this box inside box. With this = 0,0..10,10: 2,2..5,5 gives
        /// 1, 8,8..12,12 gives 2 and 11,0..12,5 gives 0.
        /// </summary>
        public int Intersect(Bounds box)
        {
            // The strict comparison means boxes that only share an edge still count as
            // overlapping.
            if (Math.Max(X1, box.X1) > Math.Min(X2, box.X2))
            {
                return (0);
            }
            if (Math.Max(Y1, box.Y1) > Math.Min(Y2, box.Y2))
            {
                return (0);
            }
            if (box.X1 >= X1 && box.X2 <= X2 &&
                box.Y1 >= Y1 && box.Y2 <= Y2)
            {
                return (1);
            }
            return (2);
        }

        public override string ToString()
        {
            return X1 + "," + Y1 + "," + X2 + "," + Y2;
        }

        /// <summary>
        /// Sign of the cross product of (ept-spt) and (pt-spt): 1 and -1 for the two sides of the
        /// line through spt and ept, 0 when pt is on that line.
        /// </summary>
        private int Position(Point spt, Point ept, Point pt)
        {
            double a = ept.X - spt.X;
            double b = ept.Y - spt.Y;
            double c = pt.X - spt.X;
            double d = pt.Y - spt.Y;
            double e = a * d - b * c;
            if (e != 0)
            {
                if (e > 0) return 1;
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// Returns 0, 1 or 2 with Intersect's meanings, treating the segment through its bounding
        /// box.
        /// </summary>
        public int IntersectLine(Point spt, Point ept)
        {
            Bounds box = new Bounds(spt, ept);
            int flag = Intersect(box);
            // A result of 0 or 1 is already final: a disjoint bounding box cannot touch the
            // segment, and an enclosed one holds the whole segment.
            if (flag != 2) return flag;
            else
            {
                // A horizontal or vertical segment fills its own bounding box, so an overlap of
                // the boxes already means the segment crosses this box.
                if (spt.X == ept.X || spt.Y == ept.Y) return 2;
                // Each direction picks the two corners lying off the segment's diagonal; if they
                // fall on different sides of the line, or one lies on it, the line passes through
                // this box.
                if (spt.X < ept.X)
                {
                    if (spt.Y < ept.Y)
                    {
                        // Rising segment (both X and Y increasing): the test uses the top-left and
                        // bottom-right corners.
                        if (Position(spt, ept, new Point(X1, Y2)) !=
                            Position(spt, ept, new Point(X2, Y1))) return 2;
                    }
                    else
                    {
                        if (Position(spt, ept, new Point(X1, Y1)) !=
                            Position(spt, ept, new Point(X2, Y2))) return 2;
                    }
                }
                else
                {
                    if (spt.Y < ept.Y)
                    {
                        if (Position(spt, ept, new Point(X1, Y1)) !=
                            Position(spt, ept, new Point(X2, Y2))) return 2;
                    }
                    else
                    {
                        if (Position(spt, ept, new Point(X1, Y2)) !=
                            Position(spt, ept, new Point(X2, Y1))) return 2;
                    }
                }
            }
            // Both tested corners lie on the same side, so the segment misses this box although
            // the bounding boxes overlap.
            return 0;
        }
    }
}
