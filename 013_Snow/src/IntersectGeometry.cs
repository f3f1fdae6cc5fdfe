/*
 * Collects the points where drawn geometry crosses a fixed 2D line. Each supported draw call maps
 * its points through the current world matrix, drops Z, builds a 2D segment or arc, and appends
 * that shape's intersections with Line to PointS. Push/PopMatrix and the Translated, Rotated and
 * Scaled calls keep a matrix stack so that nested model frames reach world space before
 * intersecting. Colour, naming, text, fills, wide lines, polygons and cylinders produce no points.
 * Callers read PointS after drawing; it is never cleared by this class.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using Grand;
using Rain;

namespace Snow
{
    /// <summary>
    /// 几何图形相交检测类
    /// </summary>
    class IntersectGeometry : Geometry
    {
        /// <summary>
        /// Current model-to-world transform; each new transform is post-multiplied, so it applies
        /// in the innermost frame.
        /// </summary>
        protected Matrax3d worldMatrax;   //当前世界坐标系下的转换矩阵
        /// <summary>
        /// Saved matrices for nested frames; PushMatrix/PopMatrix must be paired for drawing after
        /// a pop to use the right frame.
        /// </summary>
        protected Stack<Matrax3d> worldMatraxS; //矩阵堆栈 ，DWG内部模型转世界坐标系内部
        /// <summary>
        /// The line that every drawn shape is tested against; it is fixed at construction.
        /// </summary>
        protected Line2d Line;//相交直线

        /// <summary>
        /// Intersections accumulate in drawing order across all calls. No deduplication is done
        /// here, so a point can appear more than once.
        /// </summary>
        public List<Point2d> PointS;//相交点列表

        /// <summary>
        /// Maps a point to world space; the 3D overload then discards Z, so intersection is purely
        /// in the XY plane.
        /// </summary>
        protected Point2d CP(Point2d pt) { return this.worldMatrax * pt; }
        protected Point2d CP(Point3d pt) { return (this.worldMatrax * pt).To2d(); }


        /// <summary>
        /// 求交点
        /// </summary>
        /// <param name="lx"></param>
        protected void AddPoint(Linear2d lx)
        {
            // A null result means no intersection and adds nothing; otherwise all returned points
            // are appended.
            Point2d[] p2 = lx.IntersectPoint(this.Line);
            if (p2 != null)//已经确保有交点
                PointS.AddRange(p2);
        }

        /// <summary>
        /// 几何图形相交检测类
        /// </summary>
        /// <param name="dims">缩放标注值数据集合</param>
        /// <param name="line">相交直线</param>
        public IntersectGeometry(Dictionary<string, DimType> dims, Line2d line)
            :base(null,dims)
        {
            // Starts with the Matrax3d.Normal transform and an empty stack, so unframed drawing
            // uses untransformed coordinates.
            worldMatraxS = new Stack<Matrax3d>();
            worldMatrax = Matrax3d.Normal;
            PointS = new List<Point2d>();
            this.Line = line;
        }

        #region 坐标系统
        /// <summary>
        /// Colour does not affect intersections, so these calls are ignored.
        /// </summary>
        public override void SetColor(Color c)
        {
        }

        public override void SetColor(byte r, byte g, byte b, byte a)
        {
        }

        public override void SetColor(byte r, byte g, byte b)
        {
        }

        public override void PushMatrix()
        {
            this.worldMatraxS.Push(this.worldMatrax);
        }

        public override void PopMatrix()
        {
            // Popping with nothing saved keeps the current matrix rather than throwing.
            if (this.worldMatraxS.Count == 0)
                return;
            Matrax3d lastm = this.worldMatraxS.Pop();
            this.worldMatrax = lastm;
        }

        //创建了以点位为原位置的坐标系
        public override void Translated(Point3d pt)
        {
            Vector3d ve = new Vector3d(pt.X, pt.Y, pt.Z);
            Matrax3d tmat = Matrax3d.CreateTranslated(ve);
            // Post-multiplying means points drawn afterwards are first translated by pt and then
            // by the earlier frame.
            Matrax3d temat = this.worldMatrax * tmat;
            this.worldMatrax = temat;
        }

        public override void Rotated(Vector3d n, double a)
        {
            // A zero angle leaves the matrix untouched instead of multiplying by an identity
            // rotation.
            if (a != 0)
            {
                Matrax3d ramat = Matrax3d.CreateRotate(n, a);
                Matrax3d remat = this.worldMatrax * ramat;
                this.worldMatrax = remat;
            }
        }

        public override void Scaled(double x, double y, double z)
        {
            Matrax3d smat = Matrax3d.CreateScaled(x, y, z);
            Matrax3d semat = this.worldMatrax * smat;
            this.worldMatrax = semat;
        }

        public override void StartName(Object data)
        {
        }

        public override void EndName()
        {
        }

        public override void EditText(Object data)
        {
        }
        #endregion

        #region 没有实现的方法

        /// <summary>
        /// These overrides draw nothing, so widths, text and fills never add intersection points.
        /// </summary>
        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {

        }

        public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            
        }

        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {

        }

        public override void FillPolyline(IList<Point2d> ps)
        {


        }
        
        public override void FillPolyline(IList<Point2d> ps, int type, double zoom)
        {
            

        }

        public override void FillPolyline(IList<PolyPoint> ps, int type, double zoom)
        {

            
        }

        public override void FillPolyline(IList<Point2d> ps, double h, bool close)
        {


        }

        public override void FillPolyline(IList<Point3d> ps)
        {

        }
        #endregion
        /// <summary>
        /// 绘制直线，求直线交点
        /// </summary>
        /// <param name="sp"></param>
        /// <param name="ep"></param>
        public override void DrawLine(Point2d sp, Point2d ep)
        {
            Point2d spc = CP(ep);
            Point2d epc = CP(sp);
            // Both end points are mapped before the segment is built, so the segment lies in world
            // space.
            SegmentLine2d sg = new SegmentLine2d(epc, spc);
            AddPoint(sg);
        }

        /// <summary>
        /// 绘制直线，求直线交点
        /// </summary>
        /// <param name="sp"></param>
        /// <param name="ep"></param>
        public override void DrawLine(Point3d sp, Point3d ep)
        {
            Point2d spc = CP(ep);
            Point2d epc = CP(sp);
            SegmentLine2d sg = new SegmentLine2d(epc, spc);
            AddPoint(sg);
        }

        public override void DrawLine(double x1, double y1, double x2, double y2)
        {
            Point2d ep = new Point2d(x2, y2);
            Point2d sp = new Point2d(x1, y1);
            // Raw coordinates become 2D points and go through the Point2d overload, which applies
            // the matrix.
            this.DrawLine(sp, ep);
        }

        /// <summary>
        /// 绘制线段系列，求线段系列交点
        /// </summary>
        /// <param name="ps"></param>
        /// <param name="wide"></param>
        /// <param name="close"></param>
        public override void DrawPolyline(IList<PolyPoint> ps, double wide, [MarshalAs(UnmanagedType.U1)] bool close)
        {
            // A null list or one with fewer than two points forms no segment and adds nothing.
            if (ps == null || ps.Count < 2)
                return;
            Point2d p = ps[0].Point();

            Point2d point = CP(p);
            // The bulge C of vertex i describes the piece from vertex i to i+1, so wc always holds
            // the previous vertex's value. Zero means a straight segment, and any other value
            // means an arc.
            double wc = ps[0].C;//c是绘制圆弧的张角数据
            Point2d point2 = new Point2d();
            for (int i = 1; i < ps.Count; i++)
            {
                Point2d p1 = ps[i].Point();
                point2 = CP(p1);
                if (wc != 0)
                {
                    // If no arc can be built from the two points and the bulge, that piece adds no
                    // points.
                    Arc2d? ar = Arc2d.CreatorArc(point, point2, wc);
                    if (ar != null)
                        AddPoint(ar.Value);
                }
                else
                {
                    SegmentLine2d sg2 = new SegmentLine2d(point, point2);
                    AddPoint(sg2);
                }
                point = point2;
                wc = ps[i].C;
            }

            // Closing adds the piece from the last vertex back to the first, using the last
            // vertex's bulge.
            if (close)//自动闭合
            {
                if (wc != 0)
                {
                    Point2d ps0 = ps[0].Point();
                    Point2d pt = CP(ps0);
                    Arc2d? ar = Arc2d.CreatorArc(point, pt, wc);
                    if (ar != null)
                        AddPoint(ar.Value);
                }
                else
                {
                    Point2d ps0 = ps[0].Point();
                    Point2d pt = CP(ps0);
                    SegmentLine2d sg2 = new SegmentLine2d(point, pt);
                    AddPoint(sg2);
                }
            }
        }

        /// <summary>
        /// 绘制线段系列，求线段系列交点
        /// </summary>
        /// <param name="ps"></param>
        /// <param name="wide"></param>
        /// <param name="close"></param>
        public override void DrawPolyline(IList<Point2d> ps, double wide, [MarshalAs(UnmanagedType.U1)]bool close)
        {
            // The width is not used; only the centre line is intersected.
            this.DrawPolyline(ps, close);
        }

        /// <summary>
        /// 绘制线段系列，求线段系列交点
        /// </summary>
        /// <param name="ps"></param>
        /// <param name="close"></param>
        public override void DrawPolyline(IList<Point2d> ps, [MarshalAs(UnmanagedType.U1)] bool close)
        {
            // Same walk as the PolyPoint version but every piece is straight. An open list of n
            // points yields n-1 segments, and closing adds one more.
            if (ps == null || ps.Count < 2)
                return;
            Point2d p = ps[0];

            Point2d point = CP(p);
            Point2d point2 = new Point2d();
            for (int i = 1; i < ps.Count; i++)
            {
                Point2d p1 = ps[i];
                point2 = CP(p1);
                SegmentLine2d sg2 = new SegmentLine2d(point, point2);
                AddPoint(sg2);
                point = point2;
            }

            if (close)//自动闭合
            {
                Point2d ps0 = ps[0];
                Point2d pt = CP(ps0);
                SegmentLine2d sg2 = new SegmentLine2d(point, pt);
                AddPoint(sg2);
            }
        }

        /// <summary>
        /// 绘制线段系列，求线段系列交点
        /// </summary>
        /// <param name="ps"></param>
        /// <param name="close"></param>
        public override void DrawPolyline(IList<Point3d> ps, [MarshalAs(UnmanagedType.U1)] bool close)
        {
            if (ps == null || ps.Count < 2)
                return;
            Point3d p = ps[0];

            Point2d point = CP(p);
            Point2d point2 = new Point2d();
            for (int i = 1; i < ps.Count; i++)
            {
                Point3d p1 = ps[i];
                point2 = CP(p1);
                SegmentLine2d sg2 = new SegmentLine2d(point, point2);
                AddPoint(sg2);
                point = point2;
            }

            if (close)//自动闭合
            {
                Point3d ps0 = ps[0];
                Point2d pt = CP(ps0);
                SegmentLine2d sg2 = new SegmentLine2d(point, pt);
                AddPoint(sg2);
            }
        }
        
        public override void DrawCircle(Point3d pt, double r)
        {

            Point2d p = CP(pt);
            // A circle is intersected as a full arc from 0 to 2π. Only the centre passes through
            // the matrix; r is used as given.
            Arc2d ar = new Arc2d(p, 0, 2 * Math.PI, r);
            AddPoint(ar);
        }

        public override void FillCircle(Point3d pt, double r)
        {
        }

        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
            Point2d p = CP(circle);
            // Start and end angles and the radius are used unchanged; only the centre is
            // transformed.
            Arc2d ar = new Arc2d(p, startangle, endangle, r);
            AddPoint(ar);
        }

        /// <summary>
        /// The width is not used; this behaves like the three-argument overload.
        /// </summary>
        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide)
        {
            Point2d spc = CP(ep);
            // The arc is built from the transformed end points and bulge tu. If none can be
            // formed, nothing is added.
            Arc2d? ar = Arc2d.CreatorArc(CP(sp), spc, tu);
            if (ar != null)
                AddPoint(ar.Value);
        }
        public override void DrawArc(Point2d sp, Point2d ep, double tu)
        {
            Point2d spc = CP(ep);
            Arc2d? ar = Arc2d.CreatorArc(CP(sp), spc, tu);
            if (ar != null)
                AddPoint(ar.Value);
        }
        
        public override void DrawCylinder(Point3d sp, Point3d ep, double sr, double er)
        {

        }

        public override void DrawPolygonList(PolygonList ps, int mod)
        {
            
        }

        public override void DrawPolygon(Polygon ps, int mod)
        {

        }
    } //class
}
