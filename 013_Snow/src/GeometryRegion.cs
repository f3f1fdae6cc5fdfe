/*
 * Accumulates a world-space bounding box of everything drawn through it, so drawn geometry can be
 * measured against a region. Each draw override reduces its shape to a few key points: line ends,
 * corners of a wide line, text box corners, circle extremes, or the corners of an arc or polygon
 * bound. SetVal maps each point through the inherited worldMatrax into Bound. Text and circles
 * push a local frame (translate, and rotate for text) and pop it afterwards, so the shared matrix
 * returns to its earlier state. When built with isVisual true, any call made while Mode is
 * NotVisual leaves Bound unchanged.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using Rain;
using Grand;

namespace Snow
{
    /// <summary>
    /// 图形文档检测几何图形是否在区域内
    /// </summary>
    internal class GeometryRegion : GeometryPick
    {
        /// <summary>
        /// When true, every draw override returns early while the inherited Mode is
        /// GMode.NotVisual, so hidden geometry does not widen Bound.
        /// </summary>
        bool IsVisual;
        /// <summary>
        /// Running box of all points added so far; it starts from Bound3d.Infinity and each SetVal
        /// folds one transformed point into it.
        /// </summary>
        internal Bound3d Bound = Bound3d.Infinity;

        internal GeometryRegion(Dictionary<string, DimType> d, bool isVisual)
            : base(null, d, 2, 2, false,new Bounds(new Point(0,0),new Point(0,0)))
        {
            this.IsVisual = isVisual;
        }

        /// <summary>
        /// Central funnel for every point: it applies the current world matrix (including any frame
        /// pushed by text or circle drawing) before adding to Bound.
        /// </summary>
        private void SetVal(Point3d pt)
        {
            this.Bound.Add(this.worldMatrax*pt);
        }
        /// <summary>
        /// 2D points are lifted to z = 0 before transformation.
        /// </summary>
        private void SetVal(Point2d pt)
        {
            Point3d pt1 = new Point3d(pt.X, pt.Y, 0);
            SetVal(pt1);
        }
        private void SetVal(double x, double y, double z)
        {
            Point3d pt1 = new Point3d(x, y, z);
            SetVal(pt1);
        }

        /// <summary>
        /// Adds the four corners of the quad covered by a line of varying width. With n the unit
        /// perpendicular of sp→ep and half widths taken as absolute values, the corners are
        /// sp±n·startW/2 and ep±n·endW/2. For example, sp=(0,0), ep=(10,0), startW=2, endW=4 gives
        /// corners (0,±1) and (10,±2).
        /// </summary>
        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;

            Vector2d ve = ep - sp;
            Vector2d ve1 = ve.Normal().Rotate90();
            // Math.Abs lets a negative width act like its positive value.
            startW = Math.Abs(startW / 2);
            endW = Math.Abs(endW / 2);

            Vector2d ve2 = ve1 * startW;
            Point2d pnt = sp + ve2;
            SetVal(pnt);

            Vector2d ven1 = ve1 * startW;
            pnt = sp - ven1;
            SetVal(pnt);

            Vector2d ven2 = ve1 * endW;
            pnt = ep - ven2;
            SetVal(pnt);

            Vector2d ven = ve1 * endW;
            pnt = ep + ven;
            SetVal(pnt);
        }

        public override void DrawLine(Point2d sp, Point2d ep)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            SetVal(sp);
            SetVal(ep);
        }

        public override void DrawLine(Point3d sp, Point3d ep)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            SetVal(sp);
            SetVal(ep);
        }

        public override void DrawLine(double x1, double y1, double x2, double y2)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            SetVal(x1, y1, 0);
            SetVal(x2, y2, 0);
        }

        /// <summary>
        /// 显示单行文本
        /// </summary>
        /// <param name="txt"></param>
        /// <param name="pt"></param>
        /// <param name="H"></param>
        /// <param name="A"></param>
        /// <param name="Xz"></param>
        /// <param name="alignment"></param>
        public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            // An empty or null string adds nothing to the box.
            if (txt == null || txt.Length == 0)
                return;

            // The text width ws is the sum of each glyph's width from the default text style at
            // height H and width factor Xz. The box is ws wide and H high.
            ShxShape[] shapes = new ShxShape[txt.Length];
            double[] len = new double[txt.Length];
            double ws = 0;
            for (int i = 0; i < txt.Length; i++)
            {
                shapes[i] = TextStyle.Default.GetShape(txt[i]);
                len[i] = shapes[i].GetWidth(H, Xz);
                ws = ws + len[i];
            }
            double x = 0, y = 0;
            // The low two bits select horizontal alignment and the next two select vertical
            // alignment. Shift binds tighter than &, so alignment 6 gives index_H 2 (right) and
            // index_V 1 (middle).
            int index_H = alignment & 3;
            int index_V = alignment >> 2 & 3;

            //H

            if (index_H == 1) //水平对齐方式为中心
                x = -ws * 0.5;
            else if (index_H == 2)//水平对齐方式为右对齐
                x = -ws;

            //V
            if (index_V == 1)//垂直为中间 
                y = -H * 0.5;
            else if (index_V == 2)//垂直为下面
                y = -H;

            // The box is built in a local frame at pt rotated by A about Z. For ws=30, H=10 and
            // centred horizontally, the corners run from (-15,y) to (15,y+10) before the frame is
            // applied. PopMatrix restores the matrix afterwards.
            PushMatrix();
            Translated(pt);
            Rotated(new Vector3d(0, 0, 1), A);//旋转，绕Z轴

            SetVal(x, y, 0);
            SetVal(x + ws, y, 0);
            SetVal(x + ws, y + H, 0);
            SetVal(x, y + H, 0);

            PopMatrix();

            
        }

        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;

            if (txt == null || txt.Length == 0)
                return;

            Point2d[] points = new Point2d[txt.Length + 1];  //换行点 
            int size = 0;

            double x = 0, maxX = 0, y = 0;
            // Lines are spaced at 1.2 times the character height; each newline moves y down by
            // that amount.
            double height = H * 1.2;
            ShxShape[] shapes = new ShxShape[txt.Length];
            double[] len = new double[txt.Length];

            for (int i = 0; i < txt.Length; i++)
            {
                //获取单个字体
                shapes[i] = TextStyle.Default.GetShape(txt[i]);
                len[i] = shapes[i].GetWidth(H, Xz);

                // A newline closes the current line: its width x updates maxX and x restarts at 0.
                // The newline's own glyph width is not added.
                if (shapes[i].CharIndex == '\n')
                {
                    points[size++] = new Point2d(x, y);
                    y -= height;
                    maxX = Math.Max(maxX, x);
                    x = 0;
                }
                else
                {
                    x += len[i];
                }
            }
            // The last line has no trailing newline, so its width is folded into maxX here.
            maxX = Math.Max(maxX,x);
            points[size++] = new Point2d(x, y);

            double ws = 0;
            double hs = 0;
            // ly is the total block height, from the top of the first line to the last line's
            // baseline offset plus H. For two lines with H=10, y ends at -12 and ly is 22.
            double ly=H-y;

            int index_H = alignment & 3;
            int index_V = alignment >> 2 & 3;

            //H
            if (index_H == 1) //水平对齐方式为中心
                ws = -maxX * 0.5;
            else if (index_H == 2)//水平对齐方式为右对齐
                ws = -maxX;

            //V
            if (index_V == 1)//垂直为中间 
            {
                // Middle vertical alignment centres the block on pt. With ly=22, the box spans
                // hs=-11 to 11; a bottom-aligned block spans -22 to 0.
                hs = -ly * 0.5;
                y = ly * 0.5 - H;
            }
            else if (index_V == 2)//垂直为下面
            {
                hs = -ly;
                y = -H;
            }
            else
            {
                y = -y;
            }

            PushMatrix();
            Translated(pt);
            Rotated(new Vector3d(0, 0, 1), A);//旋转，绕Z轴

            // The box is maxX wide and ly high, offset by ws and hs. Two lines of widths 20 and
            // 30, centred both ways with H=10, give (-15,-11) to (15,11) in the local frame.
            SetVal(ws, hs, 0);
            SetVal(ws + maxX, hs, 0);
            SetVal(ws + maxX, hs + ly, 0);
            SetVal(ws, hs + ly, 0);

            PopMatrix();
        }

        public override void DrawPolyline(IList<PolyPoint> ps, double wide, [MarshalAs(UnmanagedType.U1)]bool close)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;

            // Width-bearing polylines are handled by the inherited DrawPolylineW, which receives
            // this object as the target.
            DrawPolylineW(this, ps, wide, close);        
        }

        /// <summary>
        /// Only the vertices are added; the width is not used, and closing adds no new vertex, so
        /// close has no effect on the box.
        /// </summary>
        public override void DrawPolyline(IList<Point2d> ps, double wide, [MarshalAs(UnmanagedType.U1)]bool close)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            foreach (Point2d pt in ps)
            {
                SetVal(pt);
            }
        }
        
        public override void DrawPolyline(IList<Point2d> ps, [MarshalAs(UnmanagedType.U1)]bool close)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            foreach (Point2d pt in ps)
            {
                SetVal(pt);
            }
        }

        public override void DrawPolyline(IList<Point3d> ps, [MarshalAs(UnmanagedType.U1)]bool close)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            foreach (Point3d pt in ps)
            {
                SetVal(pt);
            }
        }

        /// <summary>
        /// The fill overloads add the same points as the outline overloads they call, since a
        /// filled area shares the outline's bounding box.
        /// </summary>
        public override void FillPolyline(IList<Point2d> ps)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            this.DrawPolyline(ps, true);
        }

        public override void FillPolyline(IList<Point3d> ps)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            this.DrawPolyline(ps, false);
        }

        public override void FillPolyline(IList<Point2d> ps, int type, double zoom)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            this.DrawPolyline(ps, true);
        }

        public override void FillPolyline(IList<PolyPoint> ps, int type, double zoom)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            // PolyPoint fills are routed through the width overload with width 1.0 and closed.
            this.DrawPolyline(ps, 1.0, true);
        }

        public override void FillPolyline(IList<Point2d> ps, double h, bool close)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            this.DrawPolyline(ps, close);
        }

       
        public override void DrawCircle(Point3d pt, double r)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            // Circles with radius below 1 add nothing. Otherwise the four axis extremes in a frame
            // at pt are added: r=5 at (10,10) adds (15,10), (5,10), (10,15) and (10,5) before the
            // outer matrix.
            if (r >= 1)
            {
                PushMatrix();
                Translated(pt);
                SetVal(r, 0, 0);
                SetVal(-r, 0, 0);
                SetVal(0, r, 0);
                SetVal(0, -r, 0);
                PopMatrix();
            }
        }

        public override void FillCircle(Point3d pt, double r)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            DrawCircle(pt, r);
        }

        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            if (r >= 1)
            {
                // The arc is taken in 2D, so circle.Z is dropped. The four corners of the arc's
                // own 2D bound are added, which can be tighter than the full circle. The same r ≥
                // 1 rule as circles applies.
                Arc2d ar = new Arc2d(circle.To2d(), startangle, endangle, r);
                Bound2d bd = ar.Bounds();
                SetVal(bd.X1, bd.Y1, 0);
                SetVal(bd.X2, bd.Y1, 0);
                SetVal(bd.X2, bd.Y2, 0);
                SetVal(bd.X1, bd.Y2, 0);
            }
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            this.DrawArc(sp, ep, tu);
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;

            Arc2d? arc = Arc2d.CreatorArc(sp, ep, tu);
            // When no arc can be built from the end points and bulge tu, the shape is treated as
            // the straight segment sp→ep.
            if (!arc.HasValue)
            {
                SetVal(sp);
                SetVal(ep);
                return;
            }
            // Delegating to the centre/radius overload means the r ≥ 1 rule and bound corners
            // apply to bulge arcs too.
            DrawArc(arc.Value.Circle.To3d(), arc.Value.Radius, arc.Value.StartAngle, arc.Value.EndAngle);
        }

        public override void DrawCylinder(Point3d sp, Point3d ep, double sr, double er)
        {
            
        }

        public override void DrawPolygonList(PolygonList ps, int mod)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            // Polygons contribute only the four corners of their precomputed 2D bound, not their
            // individual vertices.
            Bound2d bd = ps.Bound;
            Point2d pt = new Point2d(bd.X1, bd.Y1);
            SetVal(pt);
            pt = new Point2d(bd.X2, bd.Y1);
            SetVal(pt);
            pt = new Point2d(bd.X2, bd.Y2);
            SetVal(pt);
            pt = new Point2d(bd.X1, bd.Y2);
            SetVal(pt);
        }

        public override void DrawPolygon(Polygon ps, int mod)
        {
            if (IsVisual && this.Mode == GMode.NotVisual)
                return;
            Bound2d bd = ps.Bound;
            Point2d pt = new Point2d(bd.X1, bd.Y1);
            SetVal(pt);
            pt = new Point2d(bd.X2, bd.Y1);
            SetVal(pt);
            pt = new Point2d(bd.X2, bd.Y2);
            SetVal(pt);
            pt = new Point2d(bd.X1, bd.Y2);
            SetVal(pt);
        }
    } //class
}    //ns
