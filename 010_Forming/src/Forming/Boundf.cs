/*
 * Describes an axis-aligned box in mil by its lower-left and upper-right corners and lets callers
 * build it from points, a circle or a RectangleF, grow it with Add, Update or Expand, shift it by
 * a vector and test it against a point, another box, a segment, an arc or a disc. The box
 * intersection tests return 0 when there is no overlap, 1 when the other box lies wholly inside
 * this one, and 2 for any other overlap. The segment and disc tests run the box test first and
 * refine only its 2 result. A box whose Min exceeds its Max on either axis counts as empty.
 */
using System;
using System.Runtime.CompilerServices;
using System.Collections.Generic;
using System.Drawing;

namespace Forming
{
    /// <summary>
    /// 2D矩形
    /// 用于描述图元在2D空间的位置
    /// 使用4个float描述位置：左下、右上，单位：图元单位（mil）
    /// </summary>
    public struct Boundf
    {
        /// <summary>左下角X,单位：mil</summary>
        public float MinX;
        /// <summary>左下角Y,单位：mil</summary>
        public float MinY;
        /// <summary>右上角X,单位：mil</summary>
        public float MaxX;
        /// <summary>右上角Y,单位：mil</summary>
        public float MaxY;
        /// <summary>返回一个无穷大的矩形</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Boundf Infinity()
        {
            // The result is inverted rather than huge, so IsEmpty reports it as empty. The first
            // Add or Update collapses it onto the given point or box, which makes it a seed for
            // accumulating a bound.
            return new Boundf { MinX = Single.MaxValue, MinY = Single.MaxValue, MaxX = Single.MinValue, MaxY = Single.MinValue };
        }
        /// <summary>从一个点构建一个矩形</summary>
        /// <param name="pt"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Boundf(Pointf pt)
        {
            this.MinX = this.MaxX = pt.X;
            this.MinY = this.MaxY = pt.Y;
        }
        /// <summary>从两个点构建矩形,起点为左下角，终点为右上角，谁先谁后无所谓</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Boundf(Pointf spt, Pointf ept)
        {
            this.MinX = this.MaxX = spt.X;
            this.MinY = this.MaxY = spt.Y;
            // Add sorts the two points into Min and Max, so (5,8) and (1,2) give (1,2)-(5,8).
            this.Add(ept);
        }
        /// <summary>构造函数</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal Boundf(float x1, float y1, float x2, float y2)
        {
            // The values are stored exactly as given with no reordering, so x1 > x2 yields a box
            // that IsEmpty reports as empty.
            this.MinX = x1;
            this.MinY = y1;
            this.MaxX = x2;
            this.MaxY = y2;
        }
        /// <summary>构造包含所有点的矩形</summary>
        /// <param name="pts">长度不能小于1</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Boundf(IList<Pointf> pts)
        {
            // The first point seeds both corners and the loop grows the box from it; an empty list
            // fails at pts[0].
            this.MinX = this.MaxX = pts[0].X;
            this.MinY = this.MaxY = pts[0].Y;
            for (int i = 1; i < pts.Count; i++)
                this.Add(pts[i]);
        }
        /// <summary>构造一个中心在pt，半径为r的圆矩形</summary>
        /// <param name="pt"></param>
        /// <param name="r"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Boundf(Pointf pt, float r)
        {
            // The result is the disc's square bound, so pt (10,20) with r 5 gives (5,15)-(15,25);
            // a negative r gives an empty box.
            MinX = pt.X - r;
            MinY = pt.Y - r;
            MaxX = pt.X + r;
            MaxY = pt.Y + r;
        }
        /// <summary>矩形中心点</summary>
        public Pointf CorePoint { [MethodImpl(MethodImplOptions.NoInlining)] get { return new Pointf(MinX + Width * 0.5f, MinY + Height * 0.5f); } }
        /// <summary>矩形是否是空的，空的我们只有用无穷大矩形来描述</summary>
        public bool IsEmpty { [MethodImpl(MethodImplOptions.NoInlining)] get { return MinX > MaxX || MinY > MaxY; } }
        /// <summary>对矩形沿4个方向进行拓展</summary>
        /// <param name="xlen"></param>
        /// <param name="ylen"></param>
        /// <returns></returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Boundf Expand(float xlen, float ylen)
        {
            // Each side moves outward by the given amount; negative amounts shrink the box and can
            // make it empty.
            return new Boundf { MinX = this.MinX - xlen, MinY = this.MinY - ylen, MaxX = this.MaxX + xlen, MaxY = this.MaxY + ylen };
        }
        /// <summary>此矩形是否包含输入点pt</summary>
        /// <param name="pt">被判定是否在矩形中的点</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Contains(Pointf pt)
        {
            // Edges count as inside, so a point on the boundary is contained.
            return pt.X >= MinX && pt.X <= MaxX && pt.Y >= MinY && pt.Y <= MaxY;
        }
        /// <summary>使此矩形沿某方向跨越某个点</summary>
        /// <param name="pt"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Add(Pointf pt)
        {
            // The point widens only the sides it lies beyond, so a point already inside leaves the
            // box unchanged.
            if (MinX > pt.X) MinX = pt.X;
            if (MinY > pt.Y) MinY = pt.Y;
            if (MaxX < pt.X) MaxX = pt.X;
            if (MaxY < pt.Y) MaxY = pt.Y;
        }
        /// <summary>使此矩形扩展到包含box</summary>
        /// <param name="box"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Update(Boundf box)
        {
            // This gives the union of the two boxes; passing an empty box from Infinity changes
            // nothing, because its Min values are maxima and its Max values are minima.
            if (MinX > box.MinX) MinX = box.MinX;
            if (MaxX < box.MaxX) MaxX = box.MaxX;
            if (MinY > box.MinY) MinY = box.MinY;
            if (MaxY < box.MaxY) MaxY = box.MaxY;
        }
        /// <summary>矩形和向量相加得到一个新矩形</summary>
        /// <param name="b"></param>
        /// <param name="v"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Boundf operator +(Boundf b, Vectorf v)
        {
            // Both corners shift by the same vector, so the width and height are kept.
            return new Boundf(b.MinX + v.X, b.MinY + v.Y, b.MaxX + v.X, b.MaxY + v.Y);
        }
        /// <summary>矩形和向量相减得到一个新矩形</summary>
        /// <param name="b"></param>
        /// <param name="v"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Boundf operator -(Boundf b, Vectorf v)
        {
            return new Boundf(b.MinX - v.X, b.MinY - v.Y, b.MaxX - v.X, b.MaxY - v.Y);
        }
        /// <summary>显式转换成.NET RectangleF</summary>
        /// <param name="b"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static explicit operator RectangleF(Boundf b)
        {
            // The size is taken from Width and Height, so an empty box gives a negative size.
            return new RectangleF(new PointF(b.MinX, b.MinY), new SizeF(b.Width, b.Height));
        }
        /// <summary>显式转换为Boundf</summary>
        /// <param name="b"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static explicit operator Boundf(RectangleF b)
        {
            // RectangleF.Bottom is Y plus Height, so it becomes MaxY and the round trip keeps the
            // coordinates.
            return new Boundf { MinX = b.X, MinY = b.Y, MaxX = b.Right, MaxY = b.Bottom };
        }
        /// <summary>左边</summary>
        public float Left { [MethodImpl(MethodImplOptions.NoInlining)] get { return MinX; } }
        /// <summary>下边</summary>
        public float Bottom { [MethodImpl(MethodImplOptions.NoInlining)] get { return MinY; } }
        /// <summary>右边</summary>
        public float Right { [MethodImpl(MethodImplOptions.NoInlining)] get { return MaxX; } }
        /// <summary>上边</summary>
        public float Top { [MethodImpl(MethodImplOptions.NoInlining)] get { return MaxY; } }
        /// <summary>宽度</summary>
        public float Width { [MethodImpl(MethodImplOptions.NoInlining)] get { return MaxX - MinX; } }
        /// <summary>高度</summary>
        public float Height { [MethodImpl(MethodImplOptions.NoInlining)] get { return MaxY - MinY; } }
        /// <summary>左下角</summary>
        public Pointf Point1 { [MethodImpl(MethodImplOptions.NoInlining)] get { return new Pointf(MinX, MinY); } }
        /// <summary>右上角</summary>
        public Pointf Point2 { [MethodImpl(MethodImplOptions.NoInlining)] get { return new Pointf(MaxX, MaxY); } }
        /// <summary>矩形的4个角点坐标，依次排列，且第一点和第二点始终是同x的两角</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public PointF[] GetPoints()
        {
            // The corners run from lower-left up to upper-left, then to upper-right and
            // lower-right, so with Y pointing up they are in clockwise order.
            return new PointF[] {
                new PointF(MinX, MinY), new PointF(MinX, MaxY), new PointF(MaxX, MaxY), new PointF(MaxX, MinY)
            };
        }
        /// <summary>此矩形和输入矩形box相交情况</summary>
        /// <param name="box">不能为零长度矩形</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int Intersect(Boundf box)
        {
            //相互包含及相互覆盖
            if (Math.Max(MinX, box.MinX) > Math.Min(MaxX, box.MaxX))
                return 0;
            // On each axis the overlap is the larger Min up to the smaller Max, and the boxes are
            // disjoint when this range is reversed. Boxes that only touch still overlap, so this
            // (0,0)-(10,10) against (10,0)-(20,10) gives 10 > 10, which is false.
            if (Math.Max(MinY, box.MinY) > Math.Min(MaxY, box.MaxY))
                return 0;
            // A result of 1 needs box to lie fully inside this box, edges included; when this box
            // lies inside box the result is still 2. For example, (2,2)-(5,5) inside (0,0)-(10,10)
            // gives 1, while (5,5)-(15,15) gives 2.
            if (box.MinX >= this.MinX && box.MaxX <= this.MaxX && box.MinY >= this.MinY && box.MaxY <= this.MaxY)
                return 1;
            return 2;
        }
        /// <summary>此矩形和输入线段相交情况</summary>
        /// <param name="l">不能为零长度线段</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int Intersect(Segment l)
        {
            var box = l.Bound;
            // A result of 0 (bounds disjoint) or 1 (segment bound, and so the segment, inside this
            // box) is final; only partial overlap needs the exact test.
            int flag = this.Intersect(box);
            if (flag != 2) return flag;
            // A horizontal or vertical segment fills its own bound, so an overlap of the bounds
            // already means the segment meets the box.
            if (l.Start.X == l.End.X || l.Start.Y == l.End.Y) return 2;
            // The four branches depend only on the sign of the slope. A rising slope (both
            // coordinates increasing or both decreasing) uses the top-left and bottom-right
            // corners, and a falling slope uses the bottom-left and top-right corners. These are
            // the two corners farthest apart across a line of that slope.
            if (l.Start.X < l.End.X)
            {
                if (l.Start.Y < l.End.Y)
                {
                    if (l.Position(new Pointf(this.Left, this.Top)) != l.Position(new Pointf(this.Right, this.Bottom)))
                        return 2;
                }
                else
                {
                    if (l.Position(new Pointf(this.Left, this.Bottom)) != l.Position(new Pointf(this.Right, this.Top)))
                        return 2;
                }
            }
            else
            {
                if (l.Start.Y < l.End.Y)
                {
                    if (l.Position(new Pointf(this.Left, this.Bottom)) != l.Position(new Pointf(this.Right, this.Top)))
                        return 2;
                }
                else
                {
                    if (l.Position(new Pointf(this.Left, this.Top)) != l.Position(new Pointf(this.Right, this.Bottom)))
                        return 2;
                }
            }
            // Reached only when Position gives the same value for both chosen corners.
            return 0;
        }
        /// <summary>此矩形和输入弧长相交情况</summary>
        /// <param name="arc">不能为零长度弧长</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int Intersect(Arcf arc)
        {
            // The arc decides this with its own Intersect, so the meaning of the result follows
            // Arcf.
            return arc.Intersect(this);
        }
        /// <summary>矩形和由中心点和半径长描述的圆的相交判定</summary>
        /// <param name="pt"></param>
        /// <param name="r"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int IntersectDisc(Pointf pt, float r)
        {
            // The disc's square bound is tested first; 0 or 1 from it is returned as is, and 1
            // means the square, and so the disc, lies inside this box.
            int flag = this.Intersect(new Boundf(pt, r));
            if (flag != 2) return flag;
            //选择矩形4个边上和圆心最近的点，做判定
            if (Contains(pt)) return 2;
            // With the centre inside the Y range, the nearest point of the box is straight across
            // in X. The square overlap already keeps that gap within r.
            if (this.MinY <= pt.Y && this.MaxY >= pt.Y) return 2; //矩形的上边和下边
            if (this.MinX <= pt.X && this.MaxX >= pt.X) return 2; //矩形的左边和右边
            //矩形的4个角点
            Pointf dot;
            // The centre now lies outside both ranges, so the nearest point of the box is the
            // corner on the centre's side.
            if (this.MinX > pt.X)
                dot = this.MinY > pt.Y ? new Pointf(MinX, MinY) : new Pointf(MinX, MaxY);
            else
                dot = this.MinY > pt.Y ? new Pointf(MaxX, MinY) : new Pointf(MaxX, MaxY);
            Vectorf v = dot - pt;
            // The distances are squared in double, which avoids a square root and keeps large
            // float coordinates from overflowing. For box (0,0)-(10,10), centre (13,14) and r 5,
            // the corner is (10,10) and v is (-3,-4), so 25 <= 25 gives 2. With r 4.9 the limit is
            // 24.01, so the result is 0.
            double len = (double)v.X * (double)v.X + (double)v.Y * (double)v.Y;
            double r1 = (double)r * (double)r;
            if (len <= r1) return 2;
            return 0;
        }
        /// <summary>X1=..,Y1=..,X2=..,Y2=..</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override string ToString()
        {
            // All four values are printed in Min then Max order, so an empty box shows its Min
            // values above its Max values.
            return string.Format("X1={0},Y1={1}, X2={2},Y2={3}", this.MinX, this.MinY, this.MaxX, this.MaxY);
        }
    }
}
