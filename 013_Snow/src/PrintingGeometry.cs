/*
 * Renders the program's geometry calls onto a System.Drawing Graphics surface. Points pass through
 * a matrix stack built by PushMatrix, Translated, Rotated, Scaled and PopMatrix, and then through
 * CP. CP subtracts the region's minimum corner, flips Y so it grows downward, and multiplies by
 * the XZ and YZ scales. SetColor turns each requested colour into the single colour used by later
 * pens and brushes, according to ColorMode. Drawing methods that check isPrinting output nothing
 * while Mode carries GMode.NotPrinting, and text is laid out here before its glyphs are drawn
 * under a pushed matrix.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grand;
using Rain;

namespace Snow
{
    public class PrintingGeometry : Geometry, IWalkShape
    {
        /// <summary>
        /// Current pen position for MoveTo and LineTo, already in page coordinates.
        /// </summary>
        PointF FistPoint = new PointF();

        /// <summary>
        /// The colour of every pen and brush this class creates; it changes only through SetColor.
        /// </summary>
        protected Color mColor;
        /// <summary>
        /// Current transform applied by CP; worldMatraxS holds the ones saved by PushMatrix.
        /// </summary>
        protected Matrax3d worldMatrax;
        protected Stack<Matrax3d> worldMatraxS;
        /// <summary>
        /// min_Pt is the world point that maps to the page origin; XZ and YZ scale world units to
        /// page units on each axis.
        /// </summary>
        protected Point2d min_Pt;
        protected double XZ;
        protected double YZ;
        protected Graphics G;
        protected float LineW;
        protected float TextLineW;
        protected float TextLineW2;

        /// <summary>
        /// Height of the printed region in world units, which CP uses to flip Y.
        /// </summary>
        protected double Y;

        protected bool isPrinting { get { return (Mode & GMode.NotPrinting) != GMode.NotPrinting; } }

        protected int ColorMode; // 0=标准文字,1=灰色文字,2=黑色文字.

        /// <summary>
        /// Path calls: MoveTo sets the pen position, and LineTo draws a 1-unit line from it and
        /// then moves it. Both use mColor and skip the isPrinting check.
        /// </summary>
        public void MoveTo(Point2d pt)
        {
            FistPoint = CP(pt);
        }
        public void LineTo(Point2d pt)
        {
            PointF t = CP(pt);
            G.DrawLine(new Pen(mColor, 1f), FistPoint, t);
            FistPoint = t;
        }

        /// <summary>
        /// Maps a world point to page coordinates: transform, shift by min_Pt, flip Y within Y,
        /// then scale. Example: with min (0,0), max (100,50) and scales (2,2), world point (10,40)
        /// becomes (20,20).
        /// </summary>
        protected PointF CP(Point2d pt)
        {
            pt = this.worldMatrax * pt;
            pt.Y -= min_Pt.Y;
            pt.Y = Y - pt.Y;
            pt.X -= min_Pt.X;
            pt.X *= XZ;
            pt.Y *= YZ;
            return new PointF((float)pt.X, (float)pt.Y);
        }
        /// <summary>
        /// Same mapping for 3D points; Z is dropped when the PointF is built.
        /// </summary>
        protected PointF CP(Point3d pt)
        {
            pt = this.worldMatrax * pt;
            pt.Y -= min_Pt.Y;
            pt.Y = Y - pt.Y;
            pt.X -= min_Pt.X;
            pt.X *= XZ;
            pt.Y *= YZ;
            return new PointF((float)pt.X,(float)pt.Y);
        }

        /// <summary>
        /// zs supplies the X and Y scales, and maxPt is used only for the height that CP flips
        /// about. Drawing starts in black with an identity matrix.
        /// </summary>
        public PrintingGeometry(Graphics g, Point2d minPt, Point2d maxPt, Point2d zs, int colorMode, float lineW, float textLineW, Dictionary<string, DimType> dims)
            : base(null, dims)
        {
            this.G = g;
            this.ColorMode = colorMode;
            this.TextLineW = textLineW;
            this.LineW = lineW;
            this.TextLineW2 = 1f;
            Color t = Color.Black;
            mColor = t;
            worldMatraxS = new Stack<Matrax3d>();
            Matrax3d m = Matrax3d.CreateScaled(1, 1, 1);
            worldMatrax = m;

            XZ = zs.X;
            YZ = zs.Y;

            min_Pt = minPt;

            Y = maxPt.Y - minPt.Y;
        }

        /// <summary>
        /// Every SetColor overload ends in the RGB one, so alpha is ignored.
        /// </summary>
        public override void SetColor(Color c)
        {
            this.SetColor(c.R, c.G, c.B);
        }
        public override void SetColor(Byte r, Byte g, Byte b, Byte a)
        {
            SetColor(r, g, b);
        }
        /// <summary>
        /// The colour changes only while printing. Any colour with all three channels above 240
        /// becomes black. ColorMode 1 then turns the colour into a grey weighted (r + 2g + b) / 4,
        /// so (200, 100, 0) gives 100, and ColorMode 2 makes every colour black.
        /// </summary>
        public override void SetColor(Byte r, Byte g, Byte b)
        {
            if (this.isPrinting)
            {
                if (r > 240 && g > 240 && b > 240)
                {
                    r = 0;
                    g = 0;
                    b = 0;
                }

                if (ColorMode == 1)
                {
                    int a = (r + (g << 1) + (b)) >> 2;
                    b = g = r = (byte)a;
                }
                else if (ColorMode == 2)
                {
                    b = g = r = (0);
                }

                this.LastColor_R = r;
                this.LastColor_G = g;
                this.LastColor_B = b;
                this.LastColor_A = 0;
                Color t = Color.FromArgb(255, r, g, b);
                mColor = t;
            }
        }

        public override void PushMatrix()
        {
            worldMatraxS.Push(worldMatrax);
        }
        /// <summary>
        /// Popping an empty stack keeps the current matrix.
        /// </summary>
        public override void PopMatrix()
        {
            if (worldMatraxS.Count != 0)
            {
                Matrax3d t = worldMatraxS.Pop();
                worldMatrax = t;
            }
        }

        /// <summary>
        /// Translated, Rotated and Scaled all compose onto worldMatrax in call order and are undone
        /// only by PopMatrix; a zero rotation angle is skipped.
        /// </summary>
        public override void Translated(Point3d pt)
        {
            Vector3d t = new Vector3d(pt.X, pt.Y, pt.Z);
            Matrax3d m = Matrax3d.CreateTranslated(t);
            Matrax3d s = worldMatrax * m;
            worldMatrax = s;
        }
        public override void Rotated(Vector3d n, double a)
        {
            if (a != 0)
            {
                Matrax3d m = Matrax3d.CreateRotate(n, a);
                Matrax3d s = worldMatrax * m;
                worldMatrax = s;
            }
        }
        public override void Scaled(double x, double y, double z)
        {
            Matrax3d m = Matrax3d.CreateScaled(x, y, z);
            Matrax3d s = worldMatrax * m;
            worldMatrax = s;
        }

        public override void StartName(object data)
        {
        }
        public override void EndName()
        {
        }

        public override void EditText(System.Object data)
        {
        }
        /// <summary>
        /// 画直线.
        /// </summary>
        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {
            if (this.isPrinting)
            {
                PointF[] ps = new PointF[4];

                Vector2d v = ep - sp;
                Vector2d v0 = v.Normal().Rotate90();

                PointF tt;
                Point2d p;
                startW = Math.Abs(startW / 2);
                endW = Math.Abs(endW / 2);

                Vector2d v1 = v0 * startW;
                p = sp + v1;
                tt = CP(p);
                ps[0] = tt;

                Vector2d v2 = v0 * startW;
                p = sp - v2;
                tt = CP(p);
                ps[1] = tt;

                Vector2d v3 = v0 * endW;
                p = ep - v3;
                tt = CP(p);
                ps[2] = tt;

                Vector2d v4 = v0 * endW;
                p = ep + v4;
                tt = CP(p);
                ps[3] = tt;

                G.FillPolygon(new SolidBrush(mColor), ps);
            }
        }
        /// <summary>
        /// Plain lines use a 1-unit pen, whatever LineW is.
        /// </summary>
        public override void DrawLine(Point2d sp, Point2d ep)
        {
            if (this.isPrinting)
            {
                PointF e = CP(ep);
                PointF s = CP(sp);
                G.DrawLine(new Pen(mColor, 1f), s, e);
            }
        }
        public override void DrawLine(Point3d sp, Point3d ep)
        {
            if (this.isPrinting)
            {
                PointF e = CP(ep);
                PointF s = CP(sp);
                G.DrawLine(new Pen(mColor, 1f), s,e);
            }
        }
        public override void DrawLine(double x1, double y1, double x2, double y2)
        {
            if (this.isPrinting)
            {
                Point2d pt;

                pt = new Point2d(x2, y2);
                PointF e = CP(pt);
                pt = new Point2d(x1, y1);
                PointF s = CP(pt);
                G.DrawLine(new Pen(mColor, 1f), s, e);
            }
        }

        /// <summary>
        /// Single-line text. It first sums the glyph advances, then offsets the start by alignment:
        /// horizontal 1 centres and 2 right-aligns, while vertical 1 shifts down by H/2 and 2 by H.
        /// The glyphs are then drawn in order through PickDraw with this object, under a pushed
        /// translate and rotate.
        /// </summary>
        public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (this.isPrinting)
            {
                // Null or empty text draws nothing.
                if (txt == null || txt.Length == 0) return;

                ShxShape[] shxs = new ShxShape[txt.Length];
                double[] ws = new double[txt.Length];
                double x = 0;

                int i;
                for (i = 0; i < txt.Length; i++)
                {
                    shxs[i] = TextStyle.Default.GetShape(txt[i]);
                    ws[i] = shxs[i].GetWidth(H, Xz);

                    x += ws[i];
                }

                double ox = 0;
                double oy = 0;
                //对齐方向.
                int ox_Align = alignment & 0x3;
                int oy_Align = alignment >> 2 & 0x3;
                if (ox_Align == 1)
                {
                    ox = -(x) * 0.5;
                }
                else if (ox_Align == 2)
                {
                    ox = -x;
                }
                if (oy_Align == 1)
                {
                    oy = -H * 0.5;
                }
                else if (oy_Align == 2)
                {
                    oy = -H;
                }

                this.PushMatrix();
                this.Translated(pt);
                this.Rotated(new Vector3d(0, 0, 1), A);
                for (i = 0; i < txt.Length; i++)
                {
                    shxs[i].PickDraw(this, new Point2d(ox, oy), H, Xz);
                    ox += ws[i];
                }
                this.PopMatrix();
            }
        }
        /// <summary>
        /// 绘制多行文字.
        /// \n=换行符.
        /// </summary>
        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (this.isPrinting)
            {
                if (txt == null || txt.Length == 0) return;

                ShxShape[] shxs = new ShxShape[txt.Length];
                double[] ws = new double[txt.Length];
                double[] lenS = new double[txt.Length + 1];

                double x = 0;
                double max = 0;
                double w = 0;
                int n = 0;

                //取出文字组.
                int i;
                ShxShape shx;
                for (i = 0; i < txt.Length; i++)
                {
                    shx = TextStyle.Default.GetShape(txt[i]);
                    shxs[i] = shx;
                    ws[i] = shx.GetWidth(H, Xz);
                    if (shx.CharIndex == '\n')
                    {
                        w -= H * 1.2;
                        max = Math.Max(max, x);
                        lenS[n++] = x;
                        x = 0;
                    }
                    x += ws[i];
                }

                max = Math.Max(max, x);
                lenS[n] = x;
                n = 0;

                double ox = 0;
                double oy = 0;
                // By default the first baseline is raised by the total break height, so the last
                // line sits at 0. Example with three lines and H of 10: w is -24 and the baselines
                // are 24, 12 and 0. Vertical 1 gives 7, -5 and -17, and vertical 2 gives -10, -22
                // and -34.
                double oy2 = -w;

                //对齐方向.
                int ox_Align = alignment & 0x3;
                int oy_Align = alignment >> 2 & 0x3;
                if (ox_Align == 1)
                {
                    ox = -max * 0.5;
                }
                else if (ox_Align == 2)
                {
                    ox = -max;
                }
                if (oy_Align == 1)
                {
                    oy2 = (H - w) * 0.5 - H;
                }
                else if (oy_Align == 2)
                {
                    oy2 = -H;
                }

                // ox2 is the current line's start: ox from the widest line, plus half or all of
                // the gap to that line for centre or right alignment.
                double ox2 = ox;
                x = lenS[n++];
                if (ox_Align == 1)
                {
                    ox2 += (max - x) * 0.5;
                }
                else if (ox_Align == 2)
                {
                    ox2 += (max - x);
                }
                this.PushMatrix();
                this.Translated(pt);
                this.Rotated(new Vector3d(0, 0, 1), A);
                for (i = 0; i < txt.Length; i++)
                {
                    shx = shxs[i];
                    // A newline moves to the next baseline and recomputes ox2 from that line's
                    // recorded width.
                    if (shx.CharIndex == '\n')
                    {
                        oy2 -= H * 1.2;
                        ox2 = ox;
                        x = lenS[n++];
                        if (ox_Align == 1)
                        {
                            ox2 += (max - x) * 0.5;
                        }
                        else if (ox_Align == 2)
                        {
                            ox2 += (max - x);
                        }
                    }
                    else
                    {
                        shx.PickDraw(this, new Point2d(ox2, oy2), H, Xz);
                        ox2 += ws[i];
                    }
                }
                this.PopMatrix();
            }
        }

        public override void DrawPolyline(IList<PolyPoint> ps, double wide, bool close)
        {
            if (this.isPrinting)
            {
                DrawPolylineW(this, ps, wide, close);
            }
        }
        /// <summary>
        /// Pen width is wide scaled by the smaller of XZ and YZ, with a floor of 1; for example,
        /// wide 0.3 at scales 2 and 3 gives 0.6, drawn as 1. Fewer than two points draw nothing,
        /// and close also draws the closing segment.
        /// </summary>
        public override void DrawPolyline(IList<Point2d> ps, double wide, bool close)
        {
            if (this.isPrinting)
            {
                double z;
                if (XZ < YZ)
                {
                    z = XZ;
                }
                else
                {
                    z = YZ;
                }

                wide = wide * z;
                if (wide < 1) wide = 1;

                if (ps != null && ps.Count >= 2)
                {
                    PointF[] ps2 = new PointF[ps.Count];
                    {
                        for (int i = 0; i < ps.Count; i++)
                        {
                            Point2d p = ps[i];
                            PointF t = this.CP(p);
                            ps2[i] = t;
                        }
                    }

                    if (close)
                    {
                        G.DrawPolygon(new Pen(mColor, (float)wide), ps2);
                    }
                    else
                    {
                        G.DrawLines(new Pen(mColor, (float)wide), ps2);
                    }
                }
            }
        }
        /// <summary>
        /// Uses a 1-unit pen: closed lists become a polygon outline and open ones a connected line,
        /// and fewer than two points draw nothing.
        /// </summary>
        public override void DrawPolyline(IList<Point2d> ps, bool close)
        {
            if (this.isPrinting && ps != null && ps.Count >= 2)
            {
                PointF[] ps2 = new PointF[ps.Count];
                {
                    for (int i = 0; i < ps.Count; i++)
                    {
                        Point2d p = ps[i];
                        PointF t = this.CP(p);
                        ps2[i] = t;
                    }
                }

                if (close)
                {
                    G.DrawPolygon(new Pen(this.mColor, 1), ps2);
                }
                else
                {
                    G.DrawLines(new Pen(this.mColor, 1), ps2);
                }
            }
        }
        public override void DrawPolyline(IList<Point3d> ps, bool close)
        {
            if (this.isPrinting && ps != null && ps.Count >= 2)
            {
                PointF[] ps2 = new PointF[ps.Count];
                {
                    for (int i = 0; i < ps.Count; i++)
                    {
                        Point3d p = ps[i];
                        PointF t = this.CP(p);
                        ps2[i] = t;
                    }
                }

                if (close)
                {
                    G.DrawPolygon(new Pen(mColor, 1), ps2);
                }
                else
                {
                    G.DrawLines(new Pen(mColor, 1), ps2);
                }
            }
        }

        /// <summary>
        /// Fills the polygon through the mapped points in mColor; fewer than two points draw
        /// nothing.
        /// </summary>
        public override void FillPolyline(IList<Point2d> ps)
        {
            if (this.isPrinting && ps != null && ps.Count >= 2)
            {
                int len = ps.Count;
                PointF[] ps2 = new PointF[len];
                {
                    for (int i = 0; i < ps.Count; i++)
                    {
                        Point2d p = ps[i];
                        PointF t = this.CP(p);
                        ps2[i] = t;
                    }
                }

                G.FillPolygon(new SolidBrush(mColor), ps2);
            }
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

        /// <summary>
        /// The centre goes through CP, but the radius is only multiplied by the smaller page scale,
        /// so rotation and Scaled calls do not change it.
        /// </summary>
        public override void DrawCircle(Point3d pt, double r)
        {
            if (this.isPrinting)
            {
                PointF p = CP(pt);
                double z;
                if (XZ < YZ)
                {
                    z = XZ;
                }
                else
                {
                    z = YZ;
                }
                r *= z;
                this.G.DrawArc(new Pen(mColor, 1f), (float)(p.X - r), (float)(p.Y - r), (float)(r * 2), (float)(r * 2), 0f, 360f);
            }
        }

        /// <summary>
        /// Same centre and radius rule as DrawCircle, filled with mColor.
        /// </summary>
        public override void FillCircle(Point3d pt, double r)
        {
            if (this.isPrinting)
            {
                PointF p = CP(pt);
                double z;
                if (XZ < YZ)
                {
                    z = XZ;
                }
                else
                {
                    z = YZ;
                }
                r *= z;
                RectangleF t = new RectangleF((float)(p.X - r), (float)(p.Y - r), (float)(r * 2), (float)(r * 2));
                this.G.FillEllipse(new SolidBrush(mColor), t);
            }
        }
        /// <summary>
        /// Approximates the arc with a polyline. It builds unit vectors at both angles and finds
        /// the sweep, then steps around a unit circle under a matrix translated to the centre and
        /// scaled by r, so CP places every point.
        /// </summary>
        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
            //画圆弧.
            if (!this.isPrinting) return;

            Vector2d v0 = new Vector2d(Math.Cos(startangle), Math.Sin(startangle));
            Vector2d v1 = new Vector2d(Math.Cos(endangle), Math.Sin(endangle));
            // The acos of the dot product gives u in [0, π]. When v0 % v1 is not positive the
            // sweep becomes 2π − u, so u = π/2 becomes 3π/2.
            double u = Math.Acos(v0 * v1);

            if (u < Math.PI && (v0 % v1) <= 0)
            {
                u = Math.PI * 2 - u;
            }

            PushMatrix();
            Translated(circle);
            Scaled(r, r, 1);
            {
               // The segment count grows with the sweep as u/π × 2 × PINHUA, truncated. Below 2
               // segments the arc is drawn as a single chord between its end points.
               int n= (int)(u / Math.PI * 2 * PINHUA);
               PointF[] ps = null;
                if (n < 2)
                {
                    ps = new PointF[2];
                    {
                        Point2d p = new Point2d(v0.X, v0.Y);
                        PointF t = CP(p);
                        ps[0] = t;
                    }
                    {
                        Point2d p = new Point2d(v1.X, v1.Y);
                        PointF t = CP(p);
                        ps[1] = t;
                    }
                }
                else
                {
                    double a = u / n;
                    if (n > 1)
                    {
                        ps = new PointF[n + 1];
                        {
                            Point2d p = new Point2d(v0.X, v0.Y);
                            PointF t = CP(p);
                            ps[0] = t;
                        }
                        // Each point rotates the previous one by the step a = u / n, so n steps
                        // end at the end angle apart from rounding.
                        double cos = Math.Cos(a);
                        double sin = Math.Sin(a);
                        for (int i = 0; i < n; i++)
                        {
                            double x1 = v0.X * cos - v0.Y * sin;
                            double y1 = v0.X * sin + v0.Y * cos;

                            Point2d p = new Point2d(x1, y1);
                            PointF t = CP(p);
                            ps[i + 1] = t;
                            v0.X = x1;
                            v0.Y = y1;
                        }
                    }
                }

                // The points are already in page coordinates, so the matrix can be restored before
                // drawing; the arc uses the LineW pen.
                PopMatrix();

                if (ps != null)
                {
                    G.DrawLines(new Pen(mColor, LineW), ps);
                }
            }
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide)
        {
        }

        /// <summary>
        /// Forwards with a width of 1.
        /// </summary>
        public override void DrawArc(Point2d sp, Point2d ep, double tu)
        {
            DrawArc(sp, ep, tu, 1f);
        }

        public override void DrawCylinder(Point3d sp, Point3d ep, double sr, double er)
        {
        }

        /// <summary>
        /// Outlines each polygon in turn with the LineW pen.
        /// </summary>
        public override  void DrawPolygonList(PolygonList ps, int mod)
        {
            if (this.isPrinting)
            {
                for (int i = 0; i < ps.Count; i++)
                {
                    DrawPolygon(ps[i], mod);
                }
            }
        }
        /// <summary>
        /// Draws only the closed outline, with the LineW pen; fewer than two points draw nothing.
        /// </summary>
        public override void DrawPolygon(Polygon ps, int mod)
        {
            if (this.isPrinting)
            {
                if (ps != null && ps.Count >= 2)
                {
                    PointF[] ps2 = new PointF[ps.Count];
                    {
                        for (int i = 0; i < ps.Count; i++)
                        {
                            Point2d p = ps[i];
                            PointF t = this.CP(p);
                            ps2[i] = t;
                        }
                    }
                    G.DrawPolygon(new Pen(this.mColor, LineW), ps2);
                }
            }
        }
    }
}
