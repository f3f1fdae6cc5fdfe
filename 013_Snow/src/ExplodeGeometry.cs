/*
 * Turns drawing calls into Grand entity objects instead of output: 2D and 3D lines, text and
 * centre-based arcs are created with the current world matrix applied and the current color, then
 * appended to the public EntityS list for the caller to read. Circles, fills, widened lines and
 * most polyline overloads are accepted and ignored. Polylines with PolyPoint vertices go to the
 * base DrawPolylineW helper. PushMatrix, the transform calls and PopMatrix change worldMatrax
 * between calls, and DrawMString uses them to lay out multi-line text before drawing each line
 * through DrawString.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grand;

namespace Snow
{
    class ExplodeGeometry : Geometry
    {
        /// <summary>
        /// Color given to each entity created here. SetColor always sets it with alpha 255.
        /// </summary>
        protected Color mColor;
        protected Matrax3d worldMatrax;
        protected Stack<Matrax3d> worldMatraxS;

        /// <summary>
        /// Output list; entities are appended in call order.
        /// </summary>
        public List<Entity> EntityS;

        /// <summary>
        /// Starts with white, an identity matrix, an empty matrix stack and an empty list.
        /// </summary>
        public ExplodeGeometry(Dictionary<string, DimType> dims) :
            base(null, dims)
        {
            this.mColor = Color.White;
            worldMatraxS = new System.Collections.Generic.Stack<Matrax3d>();
            this.worldMatrax = Matrax3d.Normal;
            this.EntityS = new List<Entity>();
        }

        public override void SetColor(Color c)
        {
            SetColor(c.R, c.G, c.B);
        }

        public override void SetColor(byte r, byte g, byte b, byte a)
        {
            SetColor(r, g, b);
        }

        /// <summary>
        /// Records the color in the base LastColor fields with LastColor_A set to 0, while mColor
        /// gets full opacity. The other overloads drop alpha and forward here.
        /// </summary>
        public override void SetColor(byte r, byte g, byte b)
        {
            LastColor_R = r;
            LastColor_G = g;
            LastColor_B = b;
            LastColor_A = 0;
            var c = Color.FromArgb(255, r, g, b);
            mColor = c;
        }

        public override void PushMatrix()
        {
            worldMatraxS.Push(worldMatrax);
        }

        /// <summary>
        /// An unmatched Pop leaves worldMatrax unchanged.
        /// </summary>
        public override void PopMatrix()
        {
            if (worldMatraxS.Count == 0) return;
            var x = worldMatraxS.Pop();
            worldMatrax = x;
        }

        /// <summary>
        /// Each transform is multiplied onto the right of worldMatrax; Rotated skips a zero angle.
        /// </summary>
        public override void Translated(Point3d pt)
        {
            Vector3d pv = new Vector3d(pt.X, pt.Y, pt.Z);
            Matrax3d tm = Matrax3d.CreateTranslated(pv);
            worldMatrax = worldMatrax * tm;
        }

        public override void Rotated(Vector3d n, double a)
        {
            if (a == 0) return;
            worldMatrax = worldMatrax * Matrax3d.CreateRotate(n, a);
        }

        public override void Scaled(double x, double y, double z)
        {
            Matrax3d tm = Matrax3d.CreateScaled(x, y, z);
            worldMatrax = worldMatrax * tm;
        }

        public override void StartName(object data)
        {
        }

        public override void EndName()
        {
        }

        public override void EditText(object data)
        {
        }

        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {
        }

        /// <summary>
        /// 2D lines become AcLine2D and 3D lines become DbLine, both with transformed endpoints.
        /// </summary>
        public override void DrawLine(Point2d sp, Point2d ep)
        {
            AcLine2D l = new AcLine2D(worldMatrax * sp, worldMatrax * ep);
            l.Color = mColor;
            this.EntityS.Add(l);
        }

        public override void DrawLine(Point3d sp, Point3d ep)
        {
            var ep1 = worldMatrax * ep;
            DbLine l = new DbLine(worldMatrax * sp, ep1);
            l.Color = mColor;
            this.EntityS.Add(l);
        }

        public override void DrawLine(double x1, double y1, double x2, double y2)
        {
            AcLine2D l = new AcLine2D(worldMatrax * new Point2d(x1, y1), worldMatrax * new Point2d(x2, y2));
            l.Color = mColor;
            this.EntityS.Add(l);
        }

        /// <summary>
        /// Only the insertion point is transformed; H, A and Xz are stored as given. Blank text
        /// adds nothing.
        /// </summary>
        public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (!string.IsNullOrWhiteSpace(txt))
            {
                DbText t = new DbText(worldMatrax * pt, txt, H, alignment, A, Xz);
                t.Color = mColor;
                this.EntityS.Add(t);
            }
        }

        /// <summary>
        /// Text without a newline goes straight to DrawString with the full alignment. Otherwise
        /// the lines are laid out in a frame translated to pt and rotated by A about z, with a gap
        /// of 0.2 H between lines.
        /// </summary>
        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (!string.IsNullOrWhiteSpace(txt))
            {
                var d = txt.Split('\n');
                if (d.Length == 1)
                {
                    DrawString(d[0], pt, H, A, Xz, alignment);
                    return;
                }
                PushMatrix();
                Translated(pt);
                Vector3d n = new Vector3d(0, 0, 1);
                Rotated(n, A);
                Point3d tp = new Point3d();
                double dh = H * 0.2;
                // Bits 0–1 hold the horizontal alignment passed to each line, and the higher bits
                // give the vertical choice. A value of 0 puts the last line at pt, 1 centres the
                // block on pt, and anything higher hangs the whole block below pt.
                int th = alignment & 3;
                int tw = alignment >> 2;
                if (tw > 0)
                {
                    double hs = d.Length * H + (d.Length - 1) * dh;
                    double dd;
                    if (tw == 1)
                    {
                        dd = hs / 2;
                    }
                    else
                    {
                        dd = hs;
                    }
                    tp.Y -= dd;
                }
                // Drawing starts from the last line and moves upward, so the first line ends up on
                // top.
                for (int i = d.Length - 1; i >= 0; i--)
                {
                    DrawString(d[i], tp, H, A, Xz, th);
                    tp.Y += (H + dh);
                }
                // Restores the matrix saved before the layout, so later calls are unaffected.
                PopMatrix();
            }
        }

        /// <summary>
        /// PolyPoint polylines are handed to the base helper DrawPolylineW together with this
        /// instance.
        /// </summary>
        public override void DrawPolyline(IList<PolyPoint> ps, double wide, bool close)
        {
            DrawPolylineW(this, ps, wide, close);
        }

        public override void DrawPolyline(IList<Point2d> ps, double wide, bool close)
        {
        }

        public override void DrawPolyline(IList<Point2d> ps, bool close)
        {
        }

        public override void DrawPolyline(IList<Point3d> ps, bool close)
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

        public override void DrawCircle(Point3d pt, double r)
        {
        }

        public override void FillCircle(Point3d pt, double r)
        {
        }

        /// <summary>
        /// The centre is transformed, while r and both angles are kept as given.
        /// </summary>
        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
            DbArc d = new DbArc(worldMatrax * circle, r, startangle, endangle);
            d.Color = mColor;
            this.EntityS.Add(d);
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide)
        {
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu)
        {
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
    }
}
