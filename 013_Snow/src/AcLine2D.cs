/*
 * A straight segment between two stored 2D points, with grips at both ends, file read and write,
 * and transformation. The static command chains segments from successive clicks or typed input,
 * each segment starting where the last one ended.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Grand;

namespace Snow
{
    /// <summary>
    /// 直线对象
    /// </summary>
    public class AcLine2D : Entity,ISegment2D
    {
        private Point2d mStart;
        private Point2d mEnd;

        public AcLine2D()
        {

        }
        public AcLine2D(Point2d sp, Point2d ep)
        {
            mStart = sp;
            mEnd = ep;
        }
        /// <summary>
        /// 起点
        /// </summary>
        public Point2d Start
        {
            get { return mStart; }
            set { mStart = value; }
        }
        /// <summary>
        /// 终点
        /// </summary>
        public Point2d End
        {
            get { return mEnd; }
            set { mEnd = value; }
        }

        #region 对象方法
        /// <summary>
        /// 绘制
        /// </summary>
        /// <param name="g"></param>
        public override void Draw(Geometry g)
        {
            g.DrawLine(mStart, mEnd);
        }

        /// <summary>
        /// After the base record come the start and end points with no version byte; ReadFiele
        /// reads them back in that order.
        /// </summary>
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WritePoint2d(mStart);
            f.WritePoint2d(mEnd);
        }
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            mStart = f.ReadPoint2d();
            mEnd = f.ReadPoint2d();
        }

        public override void GetGripPoints(List<Grip> grips)
        {
            grips.Add(new Grip(mStart.To3d(), 0));
            grips.Add(new Grip(mEnd.To3d(), 1));
        }
        /// <summary>
        /// Grip data 0 moves the start and 1 moves the end; any other value changes nothing.
        /// </summary>
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            int n = (int)g.Data;
            if (n == 0)
                mStart += offset;
            else if (n == 1)
                mEnd += offset;
        }
        public override void Transform(Matrax3d m)
        {
            mStart = m * mStart;
            mEnd = m * mEnd;
        }
        #endregion

        /// <summary>
        /// 绘制直线
        /// </summary>
        /// <param name="t"></param>
        internal static void _DrawLine(Editor t)
        {
            PromptPointResult pr = t.GetPoint("指定起点");
            if (pr.Status != PromptStatus.OK)
                return;

            t.StartRecord();

            Point3d ptPre = pr.Value;
            PromptPointResult pr2;
            while (true)
            {
                pr2 = t.GetPoint("指定下一点", ptPre);
                Point2d pt = pr2.Value.To2d();
                if (pr2.Status == PromptStatus.OK)//点输入
                {
                    // A click within 10 units of the previous point on both axes is ignored, so no
                    // near-zero segment is made.
                    if (Math.Abs(ptPre.X - pt.X) <= 10 && Math.Abs(ptPre.Y - pt.Y) <= 10)
                        continue;

                    t.AddEntity(new AcLine2D(ptPre.To2d(), pt), true);
                    // The accepted point becomes the start of the next segment.
                    ptPre = pr2.Value;
                }
                else if (pr2.Status == PromptStatus.Keyword)
                {
                    // Typed input is first parsed as a vector. Otherwise its absolute Utility.Val
                    // value is used as a length, but only when it is over 10, scaled onto Normal()
                    // of the direction from the previous point to pr2.Value. A zero result is
                    // skipped.
                    Vector2d V = new Vector2d();
                    Vector2d? v2 = Utility.FormatVector2d(pr2.StringResult);
                    if (v2.HasValue)
                        V = v2.Value;
                    else
                    {
                        double d = Math.Abs(Utility.Val(pr2.StringResult));//输入的长度
                        if (d > 10)
                        {
                            V = (pt - ptPre.To2d()).Normal() * d;

                        }
                    }

                    if (V.X == 0 && V.Y == 0)
                        continue;

                    pt = ptPre.To2d() + V;
                    t.AddEntity(new AcLine2D(ptPre.To2d(), pt), true);
                    ptPre = pt.To3d();
                }
                else
                    break;

            }

            // Reached once the loop breaks on any status other than a point or a keyword.
            t.EndRecord();
        }




    }
}
