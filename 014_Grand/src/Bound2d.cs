/*
 * Axis-aligned 2D box stored as a min corner (X1, Y1) and a max corner (X2, Y2). A box whose min
 * is above its max counts as empty, which is how Infinity starts before any point is added. Add
 * grows the box to take in a point and Merge folds in another box. The Intersect, IsUnion and
 * Contain tests let callers such as Arc2d reject geometry by its box.
 */
using System.Collections.Generic;

namespace Grand
{
	public struct Bound2d
	{
		public double X1, Y1;
		public double X2, Y2;

        #region 显示构造函数
        public Bound2d(IList<Point2d> ps)
        {
            // ps must hold at least one point, because the first point seeds both corners;
            // re-adding it in the loop changes nothing.
            X2 = X1 = ps[0].X;
            Y2 = Y1 = ps[0].Y;

            for (int i = 0; i < ps.Count; i++)
            {
                var t = ps[i];
                Add(t);
            }
        }

        public Bound2d(Point2d pt1, Point2d pt2, Point2d pt3)
        {
            this.X2 = this.X1 = pt1.X;
            this.Y2 = this.Y1 = pt1.Y;
            this.Add(pt2);
            this.Add(pt3);
        }
        public Bound2d(Point2d pt1, Point2d pt2)
        {
            this.X2 = this.X1 = pt1.X;
            this.Y2 = this.Y1 = pt1.Y;
            Add(pt2);
        }

        public Bound2d(Point2d pt)
        {
            this.X2 = this.X1 = pt.X;
            this.Y2 = this.Y1 = pt.Y;
        }
        #endregion
        /// <summary>
        /// 返回判断是否为空数据
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                // IsEmpty and Err test the same condition.
                if (X1 > X2 || Y1 > Y2)
                {
                    return true;
                }
                return false;
            }
        }
        public bool Err()
        {

            if (!((X1 <= X2) && (Y1 <= Y2)))

            {
                return true;
            }
            return false;
        }


        public void Add(Point2d pt)
        {
            if (X1 > pt.X)
                X1 = pt.X;
            if (X2 < pt.X)
                X2 = pt.X;
            if (Y1 > pt.Y)
                Y1 = pt.Y;
            if (Y2 < pt.Y)
                Y2 = pt.Y;
        }

        public void Merge(Bound2d m)
        {
            // Boxes whose min is above their max, such as Infinity, are skipped, so merging an
            // empty box leaves this one unchanged.
            if (!m.Err())
            {
                this.Add(new Point2d(m.X1, m.Y1));
                this.Add(new Point2d(m.X2, m.Y2));
            }
        }

        public bool Intersect(Bound2d m)
        {
            if (this.IsEmpty || m.IsEmpty)
            {
                return false;
            }

            // This is a closed test, so boxes that only share an edge or a corner still count. For
            // example, x ranges [0,1] and [1,2] intersect.
            if (!(X1 > m.X2 || X2 < m.X1
                || Y1 > m.Y2 || Y2 < m.Y1
                ))
            {
                return true;
            }
            return false;
        }
        public bool IsUnion(Bound2d m)
        {
            if (this.IsEmpty || m.IsEmpty)
            {
                return false;
            }
            // This is a strict test, so the boxes must overlap with positive width and height. For
            // example, x ranges [0,1] and [1,2] are not a union.
            if (!(X1 >= m.X2 || X2 <= m.X1
                || Y1 >= m.Y2 || Y2 <= m.Y1
                ))
            {
                return true;
            }
            return false;

        }

        // 判断矩形框是否与线段相交
        public bool Intersect(Point2d sp, Point2d ep)
        {
            // A segment whose own box misses this box cannot cross it.
            var m = new Bound2d(sp, ep);
            if (!Intersect(m))
                return false;

            // A horizontal or vertical segment crosses whenever its box overlaps this one.
            if (sp.X == ep.X || sp.Y == ep.Y)
                return true;

            // Ordering the ends by Y leaves two cases, rising right or rising left, and each case
            // tests the two corners off the segment's diagonal.
            if (sp.Y > ep.Y)
            {
                Overt.Swap(ref sp, ref ep);
            }

            var v = ep - sp;
            int a, b;

            if (sp.X < ep.X)
            {
                a = Overt.ThreeState(v % (new Point2d(X2, Y1) - sp), 0);
                b = Overt.ThreeState(v % (new Point2d(X1, Y2) - sp), 0);
                // Equal nonzero results for both corners return false; if either result is zero,
                // the code falls through to true.
                if (a != 0 && b != 0)
                    return !(a == b);
            }
            else
            {
                a = Overt.ThreeState(v % (new Point2d(X1, Y1) - sp), 0);
                b = Overt.ThreeState(v % (new Point2d(X2, Y2) - sp), 0);
                if (a != 0 && b != 0)
                    return !(a == b);
            }

            return true;
        }

        public override string ToString()
        {
            return X1 + "," + Y1 + "," + X2 + "," + Y2;
        }
        public bool Contain(Point2d pt)
        {
            if (Err())
            {
                return false;
            }
            if (pt.X >= X1 && pt.X <= X2 && pt.Y >= Y1 && pt.Y <= Y2)
            {
                return true;
            }
            return false;
        }
        public Vector2d Vector()
        {
            Vector2d v = new Vector2d(X2 - X1, Y2 - Y1);
            return v;
        }

        /// <summary>
        /// Width and Height read 0 for an empty box rather than a negative span.
        /// </summary>
        public double Width
        { get { return Err() ? 0 : X2 - X1; } }

        public double Height
        { get { return Err() ? 0 : Y2 - Y1; } }

        public Point2d Start
        { get { return new Point2d(X1, Y1); } }

        public Point2d End
        { get { return new Point2d(X2, Y2); } }

        private static Bound2d newBound2d()
        {
            Bound2d b = new Bound2d();
            b.Y1 = double.MaxValue;
            b.X1 = double.MaxValue;
            b.Y2 = double.MinValue;
            b.X2 = double.MinValue;
            return b;
        }
        /// <summary>
        /// Starts empty, with min at double.MaxValue and max at double.MinValue, so the first Add
        /// sets both corners to that point. Because it is a static field of a struct, reading it
        /// yields a copy.
        /// </summary>
        public static Bound2d Infinity = Bound2d.newBound2d();

        public Point2d Core 
		{ 
			get
			{
				// An empty box has no center, so (0, 0) is returned.
				if(this.IsEmpty)
					return new Point2d(0, 0);
				return new Point2d(X1 + Width * 0.5, Y1 + Height * 0.5); 
			}
		}
	}
}
