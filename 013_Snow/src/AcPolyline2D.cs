/*
 * A 2D polyline whose vertices hold X, Y and a bulge value, with one global width clamped to 1–100
 * and a closed flag. Indexed vertex access wraps through SetIndex. Explode turns each segment into
 * a line, or into an arc when the bulge exceeds about half a degree. The file format stores bulges
 * only when some vertex has a non-zero one. Two editor commands build polylines: one from
 * successive clicks previewed by a nested jig, and one as a closed rectangle from two corners.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using Grand;


namespace Snow
{
    /// <summary>
    /// 多段线2D，只在XY平面内存在
    /// </summary>
    public class AcPolyline2D : Entity, IPolyline2D
    {
        //顶点坐标
        private PolyPoint[] mPoints;
        //线宽
        private float mWidth;
        //闭合
        private bool mColsed;

        public AcPolyline2D()
        {

        }
        /// <summary>
        /// Width goes through the property, so constructor input is clamped; the points are copied
        /// into a new array.
        /// </summary>
        public AcPolyline2D(IList<Point2d> pts, double w, bool cols)
        {
            mPoints = (from p in pts select new PolyPoint(p)).ToArray();
            this.Width = w;
            mColsed = cols;
        }
        public AcPolyline2D(IList<PolyPoint> pts, double w, bool cols)
        {
            mPoints = pts.ToArray();
            this.Width = w;
            mColsed = cols;
        }

        #region 对象方法
        public override void Draw(Geometry e)
        {
            // mPoints can be null after reading an empty record, so an empty polyline draws
            // nothing.
            if (this.Count == 0) return;

            //绘制线条
            e.DrawPolyline(mPoints, mWidth, mColsed);
        }
        public override void GetGripPoints(List<Grip> grips)
        {
            if (this.Count == 0) return;
            for (int i = 0; i < Count; i++)
                grips.Add(new Grip(this[i].To3d(), i));
        }
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            // Only X and Y move, and the vertex keeps its bulge. The element is written back after
            // editing so the change reaches the array.
            int n = (int)g.Data;//当前移动的点
            PolyPoint pt = mPoints[n];
            Point2d pt2 = pt.Point() + offset;
            pt.X = pt2.X;
            pt.Y = pt2.Y;
            mPoints[n] = pt;
        }
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            // Writes version byte 0, then the width, the closed flag and the vertex count; a count
            // of 0 ends the record.
            f.WriteByte(0);
            f.WriteFloat(mWidth);

            f.WriteBool(Colsed);
            if (Count == 0)
            {
                f.WriteInt32(0);
                return;
            }
            f.WriteInt32(Count);

            // One flag covers the whole polyline. When every bulge is zero, each vertex stores
            // only X and Y; otherwise every vertex also stores its bulge.
            bool flag = false;//凸度
            foreach (PolyPoint p in mPoints)
                if (p.C != 0.0)
                {
                    flag = true;
                    break;
                }
            f.WriteBool(flag);
            foreach (PolyPoint p in mPoints)
            {
                f.WriteDouble(p.X);
                f.WriteDouble(p.Y);
                if (flag)
                    f.WriteDouble(p.C);
            }
        }
        public override void ReadFiele(SnowFile f)
        {
            // Mirrors WriteFiele, but assigns the width directly, so a stored value bypasses the
            // 1–100 clamp of Width.
            base.ReadFiele(f);
            int n = f.ReadByte();

            mWidth = f.ReadFloat();
            mColsed = f.ReadBool();
            int c = f.ReadInt32();
            // A zero count leaves mPoints null, which Count reports as 0.
            if (c == 0)
            {
                mPoints = null;
                return;
            }
            mPoints = new PolyPoint[c];
            bool flag = f.ReadBool();//是否带有凸度
            for (int i = 0; i < c; i++)
            {
                double x = f.ReadDouble();
                double y = f.ReadDouble();
                double c1 = flag ? f.ReadDouble() : 0.0;
                mPoints[i] = new PolyPoint(x, y, c1);
            }
        }

        /// <summary>
        /// 偏移变换
        /// </summary>
        /// <param name="m"></param>
        public override void Transform(Matrax3d m)
        {
            // Only vertex positions are transformed; bulges keep their values.
            for (int i = 0; i < Count; i++)
            {
                PolyPoint pt = mPoints[i];
                Point2d p = pt.Point().Transform(m);
                pt.X = p.X;
                pt.Y = p.Y;
                mPoints[i] = pt;
            }
            // Width scales with the matrix zoom and is clamped again by the property; width 80
            // under zoom 2 becomes 100.
            double w = mWidth * m.Zoom();//宽度特别处理
            Width = w;
        }

        /// <summary>
        /// Walks the segments from each vertex to the next, and adds the closing segment back to
        /// vertex 0 only when closed; a closed triangle gives 0-1, 1-2 and 2-0. Segments whose ends
        /// are within 1 unit on both axes are skipped. Each new entity copies the layer and colour.
        /// Returns false only when there are fewer than two vertices.
        /// </summary>
        public override bool Explode(List<Entity> es)
        {
            if (Count < 2) return false;

            PolyPoint p1 = mPoints[0];
            PolyPoint p2 = new PolyPoint();
            for (int i = 1; i <= Count; i++)
            {
                if (i == Count)
                {
                    if (!Colsed) break;
                    p2 = mPoints[0];
                }
                else
                    p2 = mPoints[i];


                if (Math.Abs(p1.X - p2.X) > 1 || Math.Abs(p1.Y - p2.Y) > 1)
                {
                    // The bulge comes from the segment's start vertex.
                    if (Math.Abs(p1.C) > 0.00873)//0.5度
                    {
                        Point2d p4 = p2.Point();
                        Entity al = DbArc.Creator(p1.Point(), p4, p1.C);
                        al.Layer = Layer;
                        al.Color = Color;

                        es.Add(al);
                    }
                    else
                    {
                        Point2d p3 = p2.Point();
                        Point3d pt3 = p3.To3d();
                        es.Add(new DbLine(p1.Point().To3d(), pt3) { Layer = Layer, Color = Color });
                    }
                }
                p1 = p2;
            }
            return true;
        }
        #endregion

        #region 属性定义
        /// <summary>
        /// 顶点数
        /// </summary>
        [DisplayName("顶点数量"), Category("多段线")]
        public int Count { get { if (mPoints != null) return mPoints.Length; else return 0; } }

        /// <summary>
        /// 2D多段线的全局线宽
        /// </summary>
        [DisplayName("线宽"), Entity(Matching = true), Category("多段线")]
        public double Width
        {
            get
            {
                return mWidth;
            }
            set
            {
                // Clamps the value to 1–100 and stores it as a float.
                if (value < 1)
                    value = 1;
                if (value > 100)
                    value = 100;
                mWidth = (float)value;
            }
        }
        /// <summary>
        /// 闭合设置
        /// </summary>
        [Category("多段线"), DisplayName("闭合")]
        public bool Colsed
        {
            get { return mColsed; }
            set { mColsed = value; }
        }

        /// <summary>
        /// 指定顶点的XY坐标值
        /// </summary>
        /// <param name="i"></param>
        /// <returns></returns>
        public Point2d this[int i]
        {
            get
            {
                SetIndex(ref i);
                return mPoints[i].Point();
            }
            set
            {
                SetIndex(ref i);
                PolyPoint pt = mPoints[i];
                pt.X = value.X;
                pt.Y = value.Y;
                mPoints[i] = pt;
            }
        }
        /// <summary>
        /// 获取指定顶点的凸度，索引超出范围时按顶点数循环
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public double GetBulge(int index)
        {
            SetIndex(ref index);
            return mPoints[index].C;
        }
        public void SetBulge(int index, double value)
        {
            SetIndex(ref index);
            PolyPoint pt = mPoints[index];
            pt.C = value;
            mPoints[index] = pt;
        }
        /// <summary>
        /// Wraps an index into 0..Count-1 by adding or subtracting Count; with 4 vertices, -1
        /// becomes 3 and 9 becomes 1. With no vertices the index is left unchanged.
        /// </summary>
        private void SetIndex(ref int index)
        {
            if (Count == 0) return;
            while (index < 0)
                index += Count;
            while (index >= Count)
                index -= Count;
        }
        #endregion

        #region 静态方法

        internal static void _DrawPolyline2D(Editor t)
        {
            PromptPointResult pr = t.GetPoint("指定起点");
            if (pr.Status != PromptStatus.OK)
                return;

            t.StartRecord();//开始记录

            Point3d ptPre = pr.Value;
            PolyPoint p2 = new PolyPoint(pr.Value.To2d());
            // Pts always ends with a temporary cursor slot: it starts as the first point twice,
            // and each accepted click overwrites the slot and appends a new one. The jig gets a
            // copy from ToArray, so its preview edits never touch Pts.
            List<PolyPoint> Pts = new List<PolyPoint>() { p2, p2 };
            PromptPointResult pr2;
            while (true)
            {
                pr2 = t.GetPoint("指定下一点", new DrawPolyline2DJig(ptPre, Pts.ToArray()));
                // Cancel abandons the whole polyline; any other status that is not a point
                // finishes it.
                if (pr2.Status == PromptStatus.Cancel)
                {
                    t.EndRecord();
                    return;
                }
                if (pr2.Status != PromptStatus.OK)
                    break;
                else
                {
                    ptPre = pr2.Value;
                    p2 = new PolyPoint(pr2.Value.To2d());
                    Pts[Pts.Count - 1] = p2;//替换临时点
                    Pts.Add(p2);//添加
                }
            }

            // More than two entries means at least two real points plus the slot. The slot is
            // dropped and an open polyline of width 1 is added.
            if (Pts.Count > 2)
            {
                Pts.RemoveAt(Pts.Count - 1);
                AcPolyline2D ap = new AcPolyline2D(Pts, 1, false);
                t.AddEntity(ap, true);
            }


            t.EndRecord();

        }
        /// <summary>
        /// Builds a closed four-vertex polyline from the corners of the box spanned by two clicks.
        /// </summary>
        internal static void _DrawPolyline2D2(Editor t)
        {

            PromptPointResult pr = t.GetPoint("指定起点");
            if (pr.Status != PromptStatus.OK)
                return;
            PromptPointResult pr2 = t.GetPoint("指定下一点", new Rectang2DJig(pr.Value.To2d(), System.Drawing.Color.White, 1));
            if (pr2.Status != PromptStatus.OK)
                return;
            Bound2d bd = new Bound2d(pr.Value.To2d(), pr2.Value.To2d());
            // Boxes 10 units or less wide or high are dropped before recording starts.
            if (bd.Width <= 10 || bd.Height <= 10)
                return;

            t.StartRecord();//开始记录
            Point2d[] pts =
             {
                 new Point2d(bd.X1,bd.Y1),
                 new Point2d(bd.X2,bd.Y1),
                 new Point2d(bd.X2,bd.Y2),
                 new Point2d(bd.X1,bd.Y2)
             };

            t.AddEntity(new AcPolyline2D(pts, 1, true), true);

            t.EndRecord();
        }

        private class DrawPolyline2DJig : DrawJig
        {
            internal PolyPoint[] Pts;
            public DrawPolyline2DJig(Point3d pt, PolyPoint[] pts)
                : base(pt)
            {
                Pts = pts;
            }

            public override void WorldDraw(Point3d pt, Geometry g)
            {
                g.SetColor(Color.White);
                // Overwrites the last array element with the cursor point each frame, so the final
                // segment of the preview follows the cursor.
                Pts[Pts.Length - 1] = new PolyPoint(pt.To2d());
                g.DrawPolyline(Pts, 1, false);
            }
        }
        #endregion
    }
}
