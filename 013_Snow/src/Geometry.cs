/*
 * Draws 2D and 3D entities through immediate-mode GL calls: coloured lines, wide polylines and
 * arcs, hatched or solid fills, text, aligned and rotated dimensions, tubes and box faces. Each
 * instance holds the last colour set, a colour lock, a flags mode, a 2D/3D switch and a table of
 * named dimension styles. The static helpers take a Geometry and call its virtual methods, so a
 * derived class that overrides DrawLine, DrawString or SetColor also changes how the helpers'
 * output is produced. Text goes from DrawLineString to DrawString or DrawMString, which lay out
 * ShxShape glyphs from TextStyle.Default under a push, translate, rotate and pop of the matrix.
 * The dimension helpers save the current colour, may switch to the style's arrow and text colours,
 * and restore the saved colour at the end.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using Rain;

namespace Snow
{
    public class Geometry
    {
        /// <summary>
        /// Segment count handed to every arc and circle subdivision call here. It is static and
        /// writable, so changing it changes every instance at once.
        /// </summary>
        public static uint SUBDIVIDE = 66;
        public static int PINHUA = 90;
        /// <summary>
        /// Bit flags changed only through SetMode; IsseleFill reads the SeleFill bit.
        /// </summary>
        protected GMode Mode;
        /// <summary>
        /// The last colour accepted by SetColor. GetColor returns it, and the dimension helpers
        /// read it to restore the colour after drawing arrows and text in their own colours.
        /// </summary>
        protected Byte LastColor_R, LastColor_G, LastColor_B, LastColor_A;
        /// <summary>
        /// When true, every SetColor overload returns at once, so the colour already set stays in
        /// force.
        /// </summary>
        internal bool isSetColor;
        /// <summary>
        /// Both constructors set this to 1; Purpose() returns it unchanged.
        /// </summary>
        internal int _Purpose;
        internal Grand.Point3d _MousePoint;
        /// <summary>
        /// Chooses how SetColor and SetMaterial apply a colour: as a vertex colour when false, or
        /// as front emission material when true. EndBlendColor, SquareColumn and Polygon3d also
        /// test it.
        /// </summary>
        public bool is3D;
        /// <summary>
        /// Dimension styles looked up by name in DrawAlignedDim and in the string overload of
        /// DrawRotatedDim; it may be null, and then a new default DimType is used.
        /// </summary>
        public Dictionary<string, DimType> DimS;
        /// <summary>
        /// Source of ZoomNum. The public constructor leaves it null, so ZoomNum and DrawString need
        /// an instance built with a Context.
        /// </summary>
        internal Context mContext;
        internal Grand.Bound3d _ViewRegion;

        /// <summary>
        /// True only while the SeleFill bit is set in Mode.
        /// </summary>
        protected bool IsseleFill { get { return (Mode & GMode.SeleFill) == GMode.SeleFill; } }

        public Grand.Bound3d ViewRegion { get { return _ViewRegion; } }

        /// <summary>
        /// Both constructors set the same defaults. They differ only in whether a Context is
        /// supplied.
        /// </summary>
        internal Geometry(Context g, Dictionary<String, DimType> dims)
        {
            mContext = g;
            is3D = false;
            DimS = dims;
            isSetColor = false;
            _Purpose = 1;
        }

        public Geometry(Dictionary<String, DimType> dims)
        {
            mContext = null;
            is3D = false;
            DimS = dims;
            isSetColor = false;
            _Purpose = 1;
        }

        public Grand.Point3d MousePoint() { return _MousePoint; }

        /// <summary>
        /// Forwards to the context. DrawString compares text height against this value.
        /// </summary>
        public double ZoomNum { get { return mContext.ZoomNum; } }

        //是拾取上下文还是绘图上下文
        public int Purpose() { return _Purpose; }

        /// <summary>
        /// GMode.None clears every flag. Any other value is XORed in, so passing the same flag
        /// twice toggles it back off: SetMode(SeleFill) twice leaves IsseleFill false.
        /// </summary>
        public void SetMode(GMode v)
        {
            if (v == GMode.None) Mode = GMode.None;
            else Mode ^= v;
        }

        /// <summary>
        /// Pure black (0,0,0) is ignored whatever its alpha, so black can never replace the current
        /// colour through SetColor. LastColor keeps the previous value in that case.
        /// </summary>
        public virtual void SetColor(Color c)
        {
            if (isSetColor)
                return;
            if (c.R == 0 && c.G == 0 && c.B == 0)
                return;
            LastColor_R = c.R;
            LastColor_G = c.G;
            LastColor_B = c.B;
            LastColor_A = c.A;
            // In 2D the colour goes out as a vertex colour with its alpha. In 3D it becomes front
            // emission material with alpha fixed at 1.
            if (!is3D) GL.glColor4ub(LastColor_R, LastColor_G, LastColor_B, LastColor_A);
            else
            {
                float[] rgb = new[] { LastColor_R / 255f, LastColor_G / 255f, LastColor_B / 255f, 1f };
                GL.glMaterialfv(GL.GL_FRONT, GL.GL_EMISSION, rgb);
            }
        }

        /// <summary>
        /// Same rules as the Color overload. The dimension helpers call this one to restore the
        /// colour they saved.
        /// </summary>
        public virtual void SetColor(byte r, byte g, byte b, byte a)
        {
            if (isSetColor)
                return;
            if (r == 0 && g == 0 && b == 0)
                return;
            LastColor_R = r;
            LastColor_G = g;
            LastColor_B = b;
            LastColor_A = a;
            if (!is3D) GL.glColor4ub(r, g, b, a);
            else
            {
                float[] rgb = new[] { r / 255f, g / 255f, b / 255f, 1f };
                GL.glMaterialfv(GL.GL_FRONT, GL.GL_EMISSION, rgb);
            }
        }

        public virtual void SetColor(byte r, byte g, byte b)
        {
            if (isSetColor)
                return;
            if (r == 0 && g == 0 && b == 0)
                return;
            LastColor_R = r;
            LastColor_G = g;
            LastColor_B = b;
            // The stored alpha is 0 here. GetColor does not read alpha, but a later restore
            // through the four-byte overload would pass this 0 on.
            LastColor_A = 0;
            if (!is3D) GL.glColor3ub(r, g, b);
            else
            {
                float[] rgb = new []{ r / 255f, g / 255f, b / 255f ,1f};
                GL.glMaterialfv(GL.GL_FRONT,GL.GL_EMISSION,rgb);
            }
        }

        /// <summary>
        /// Alpha is not carried over; the returned colour is built from the three stored channels
        /// only.
        /// </summary>
        public Color GetColor() { return Color.FromArgb(LastColor_R, LastColor_G, LastColor_B); }

        public virtual void PushMatrix() { GL.glPushMatrix(); }
        public virtual void PopMatrix() { GL.glPopMatrix(); }
        public virtual void Translated(Grand.Point3d pt) { GL.glTranslated(pt.X, pt.Y, pt.Z); }
        /// <summary>
        /// The angle is taken in radians and converted to the degrees that glRotated expects. For
        /// example, a = π/2 rotates 90°.
        /// </summary>
        public virtual void Rotated(Grand.Vector3d n, double a) { GL.glRotated(a * 180.0 / Math.PI, n.X, n.Y, n.Z); }
        public virtual void Scaled(Double x, Double y, Double z) { GL.glScaled(x, y, z); }

        /// <summary>
        /// No-ops in this class. Derived geometries may override StartName, EndName and EditText.
        /// </summary>
        public virtual void StartName(Object data)
        {
        }
        public virtual void EndName()
        {
        }

        public virtual void EditText(Object data)
        {
        }

        /// <summary>
        /// Draws the thin centre line from sp to ep and then a quad whose half-width tapers from
        /// startW/2 at sp to endW/2 at ep. With startW = 0 the quad comes to a point at sp, which
        /// the dimension helpers use for arrowheads. Negative widths act like positive ones because
        /// of Math.Abs.
        /// </summary>
        public virtual void DrawLine(Grand.Point2d sp, Grand.Point2d ep, double startW, double endW)
        {
            // The local names are swapped and swapped back, so the 3D call still runs from sp to
            // ep.
            var sp3d = ep.To3d();
            var ep3d = sp.To3d();
            DrawLine(ep3d, sp3d);
            // Unit vector perpendicular to the line. Both ends are offset along it to the two
            // sides.
            var fx = (ep - sp).Normal().Rotate90();
            startW = Math.Abs(startW / 2);
            endW = Math.Abs(endW / 2);
            Grand.Point2d p;
            // Corners go sp+side, sp−side, ep−side, ep+side, so the quad's edges do not cross.
            GL.glBegin(GL.GL_QUADS);
            var v = fx * startW;
            p = sp + v;
            GL.glVertex2d(p.X, p.Y);
            v = fx * startW;
            p = sp - v;
            GL.glVertex2d(p.X, p.Y);
            v = fx * endW;
            p = ep - v;
            GL.glVertex2d(p.X, p.Y);
            v = fx * endW;
            p = ep + v;
            GL.glVertex2d(p.X, p.Y);
            GL.glEnd();
        }

        public virtual void DrawLine(Grand.Point2d sp, Grand.Point2d ep)
        {
            // Same two-step swap as above; the line still runs from sp to ep.
            Grand.Point3d sp3d = ep.To3d();
            Grand.Point3d ep3d = sp.To3d();
            DrawLine(ep3d, sp3d);
        }

        /// <summary>
        /// One GL_LINES segment between two 3D points; every 2D DrawLine overload ends up here.
        /// </summary>
        public virtual void DrawLine(Grand.Point3d sp, Grand.Point3d ep)
        {
            GL.glBegin(GL.GL_LINES);
            GL.glVertex3d(sp.X, sp.Y, sp.Z);
            GL.glVertex3d(ep.X, ep.Y, ep.Z);
            GL.glEnd();
        }

        public virtual void DrawLine(double x1, double y1, double x2, double y2)
        {
            GL.glBegin(GL.GL_LINES);
            GL.glVertex2d(x1, y1);
            GL.glVertex2d(x2, y2);
            GL.glEnd();
        }

        /// <summary>
        /// Lays out a single line of glyphs at pt, rotated by A radians about Z. H is the text
        /// height and Xz is passed to every glyph's width and draw calls. Nothing is drawn for null
        /// or empty text.
        /// </summary>
        public virtual void DrawString(String txt, Grand.Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (txt == null || txt.Length == 0) return;
            // Text shorter than the context's zoom value is skipped entirely. For example, H = 2
            // with ZoomNum = 3 draws nothing.
            if (H < mContext.ZoomNum)
                return;

            var lib = TextStyle.Default;
            var shs = new ShxShape[txt.Length];
            var wds = new double[txt.Length];
            double Wz = 0;
            // The first pass fetches each glyph and sums the widths, because horizontal alignment
            // needs the total width before any glyph is placed.
            for (int i = 0; i < txt.Length; i++)
            {
                shs[i] = lib.GetShape(txt[i]);
                wds[i] = shs[i].GetWidth(H, Xz);
                Wz += wds[i];
            }

            var Xoff = 0.0;
            var Yoff = 0.0;
            // Bits 0–1 choose horizontal alignment and bits 2–3 vertical: 0 leaves the offset at
            // 0, 1 shifts by half, 2 shifts by the full size. For example, alignment 5 gives
            // horizontal 1 and vertical 1, so text 10 wide and 4 high starts at (−5, −2) about pt.
            // Value 3 in either field acts like 0.
            var horizontalAlignment = alignment & 3;
            var verticalAlignment = alignment >> 2 & 3;
            switch (horizontalAlignment)
            {
                case 1:
                    Xoff = -Wz * 0.5;
                    break;
                case 2:
                    Xoff = -Wz;
                    break;
            }
            switch (verticalAlignment)
            {
                case 1:
                    Yoff = -H * 0.5;
                    break;
                case 2:
                    Yoff = -H;
                    break;
            }

            // Translate and then rotate, so glyph offsets are measured along the rotated baseline
            // with pt as the pivot. The matrix is popped afterwards, so the caller's transform is
            // unchanged.
            PushMatrix();
                Translated(pt);
                Rotated(new Grand.Vector3d(0, 0, 1), A);
                for (var i = 0; i < txt.Length; i++)
                {
                    // Each glyph starts where the previous one ended; Xoff advances by that
                    // glyph's width.
                    shs[i].GLDraw(new Grand.Point2d(Xoff, Yoff), H, Xz);
                    Xoff += wds[i];
                }
            PopMatrix();
        }
        /// <summary>
        /// Multi-line variant of DrawString that breaks lines at '\n' with a line pitch of 1.2·H.
        /// Each line is aligned within the widest line's width. Unlike DrawString, there is no zoom
        /// cutoff here and mContext is not read.
        /// </summary>
        public virtual void DrawMString(String txt, Grand.Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (txt == null || txt.Length == 0) return;

            var lib = TextStyle.Default;
            var shs = new ShxShape[txt.Length];
            var wds = new double[txt.Length];
            Double mxWz = 0;
            // Holds one width per line. There can be at most one more line than there are
            // characters, so Length+1 is enough.
            var Wzs = new Double[txt.Length + 1];
            var Wz = 0.0;
            var Hz = 0.0;
            var m = 0;
            for (var i = 0; i < txt.Length; i++)
            {
                var sh = lib.GetShape(txt[i]);
                shs[i] = sh;
                wds[i] = sh.GetWidth(H, Xz);
                // A newline closes the current line: its width is stored, the widest width is
                // updated, and Hz moves down one line pitch. Hz ends at −1.2·H times the number of
                // newlines.
                if (sh.CharIndex == '\n')
                {
                    Hz -= H * 1.2;
                    mxWz = Math.Max(mxWz, Wz);
                    Wzs[m++] = Wz;
                    Wz = 0;
                }
                Wz += wds[i];
            }

            // Closes the last line, which has no trailing newline.
            mxWz = Math.Max(mxWz, Wz);
            Wzs[m] = Wz;
            m = 0;

            var Xoff = 0.0;
            // By default the first line is raised by the block's height, so the last line's
            // baseline lands on pt. For two lines, Hz = −1.2·H and the first baseline sits at
            // +1.2·H.
            var Yoff = -Hz;
            var horizontalAlignment = alignment & 3;
            var verticalAlignment = alignment >> 2 & 3;
            switch (horizontalAlignment)
            {
                case 1:
                    Xoff = -mxWz * 0.5;
                    break;
                case 2:
                    Xoff = -mxWz;
                    break;
            }
            switch (verticalAlignment)
            {
                case 1:
                    // Vertical centring. With two lines and H = 10, Hz = −12, so Yoff = (22·0.5) −
                    // 10 = 1: the first baseline is 1 unit above pt.
                    Yoff = ((H - Hz) * 0.5) - H;
                    break;
                case 2:
                    Yoff = -H;
                    break;
            }
            // The first line's start is its block-left Xoff plus the slack against the widest
            // line. For example, line widths 10 and 6 with centring give Xoff = −5, so the first
            // line starts at −5 and the second at −5 + 2 = −3.
            var Xstart = Xoff;
            Wz = Wzs[m++];
            switch (horizontalAlignment)
            {
                case 1:
                    Xstart += (mxWz - Wz) * .5;
                    break;
                case 2:
                    Xstart += mxWz - Wz;
                    break;
            }

            PushMatrix();
                Translated(pt);
                Rotated(new Grand.Vector3d(0, 0, 1), A);
                for (var i = 0; i < txt.Length; i++)
                {
                    // A newline draws nothing. It drops the baseline one pitch, picks up the next
                    // stored line width and resets the start for that line's alignment.
                    if (shs[i].CharIndex == '\n')
                    {
                        Yoff -= H * 1.2;
                        Xstart = Xoff;
                        Wz = Wzs[m++];
                        switch (horizontalAlignment)
                        {
                            case 1:
                                Xstart += (mxWz - Wz) * 0.5;
                                break;
                            case 2:
                                Xstart += mxWz - Wz;
                                break;
                        }
                        continue;
                    }
                    shs[i].GLDraw(new Grand.Point2d(Xstart, Yoff), H, Xz);
                    Xstart += wds[i];
                }
            PopMatrix();
        }

        /// <summary>
        /// Draws text with System.Drawing through each glyph's GDIDraw, transformed by a
        /// translation to pt followed by a rotation of A about Z. It returns the total advance
        /// width, or 0 for null, empty or whitespace-only text. There is no alignment, and glyphs
        /// always start at the local origin.
        /// </summary>
        public static double GDIDrawText(Graphics g, Color C, String txt, PointF pt, double H, double Fz, double A)
        {
            if (string.IsNullOrWhiteSpace(txt))
                return 0;

            var mat = Grand.Matrax3d.CreateTranslated(new Grand.Vector3d(pt.X, pt.Y, 0));
            mat *= Grand.Matrax3d.CreateRotate(Grand.Vector3d.ZAxis, A);

            // The pen is created once, shared by all glyphs and disposed before returning.
            var p = new Pen(C);

            var Xstart = 0.0;
            var Ystart = 0.0;
            var wd = 0.0;
            var W = 0.0;

            {
                ShxShape sh;
                int k = 0;
                for (; k < txt.Length; k++)
                {
                    sh = TextStyle.Default.GetShape(txt[k]);
                    wd = sh.GetWidth(H, Fz);
                    W += wd;
                    sh.GDIDraw(g, p, mat, new Grand.Point2d(Xstart, Ystart), H, Fz);
                    Xstart += wd;
                }
            }

            p.Dispose();
            return W;
        }

        public virtual void DrawPolyline(IList<PolyPoint> ps, double wide, bool close)
        {
            // Arcs and straight runs are split out by DrawPolylineW.
            DrawPolylineW(this, ps, wide, close);
        }

        /// <summary>
        /// Always draws the thin outline through every input point. When wide &gt; 1 it also builds
        /// a filled band of that width over a simplified copy of the path, with mitred joins at
        /// sharper corners. Fewer than two points draws nothing.
        /// </summary>
        public virtual void DrawPolyline(IList<Grand.Point2d> ps, double wide, bool close)
        {
            if (ps == null || ps.Count < 2)
                return;
            // Kept points, their unit directions and the corner angles between them. The extra
            // slot leaves room for the closing point appended for closed outlines.
            var pts = new Grand.Point2d[ps.Count + 1];
            var vecs = new Grand.Vector2d[ps.Count + 1];
            var cors = new double[ps.Count + 1];
            var pc = 1;
            var vc = 0;
            var cc = 0;
            Grand.Point2d temp_p = ps[0];
            pts[0] = temp_p;

            Grand.Vector2d tempv;
            // The thin outline is emitted from the raw points. The loop uses the same pass to
            // build the simplified path used by the band.
            GL.glBegin(close ? GL.GL_LINE_LOOP : GL.GL_LINE_STRIP);
            {
                Grand.Point2d p = ps[0];
                GL.glVertex2d(ps[0].X, p.Y);
                for (int i = 1;i<ps.Count;i++)
                {
                    p = ps[i];
                    GL.glVertex2d(ps[i].X, p.Y);
                    tempv = ps[i] - pts[pc - 1];
                    // A point closer than √20 ≈ 4.47 to the last kept point is dropped from the
                    // band. The thin outline still includes it.
                    if (tempv.LengthSqrd() > 20)
                    {
                        tempv = tempv.Normal();
                        // Direction and corner angle are recorded only when there is a previous
                        // direction to compare with. The first kept segment has none.
                        if (pc > 1)
                        {
                            Grand.Vector2d v = vecs[vc - 1].R();
                            double sa = tempv * v;
                            // Exactly collinear continuations do not add a corner. The last kept
                            // point slides forward to the new point and its direction is
                            // recomputed from the point before it.
                            if (Math.Abs(sa) != 1)
                            {
                                pts[pc++] = ps[i];
                                vecs[vc++] = tempv;
                                cors[cc++] = Math.Acos(sa);
                            }
                            else
                            {
                                pts[pc - 1] = ps[i];
                                Grand.Vector2d vtemp = (ps[i] - pts[pc - 2]).Normal();
                                vecs[vc - 1] = vtemp;
                            }
                        }
                        else
                        {
                            pts[pc++] = ps[i];
                            vecs[vc++] = tempv;
                        }
                    }
                }
                GL.glEnd();
            }

            // The band needs at least one kept segment. From here on, wide is the half-width.
            if (wide > 1 && pc >= 2)
            {
                wide *= 0.5;

                if (close)
                {
                    // A closed band needs three kept points and a final point more than √20 from
                    // the start. Otherwise the band is drawn open.
                    if (pc < 3)
                    {
                        close = false;
                    }
                    else
                    {
                        // Closing adds the segment back to ps[0] and two corner angles: one where
                        // that segment leaves the last point, and one where it meets the first
                        // segment.
                        tempv = (ps[0] - pts[pc - 1]);
                        if (tempv.LengthSqrd() > 20)
                        {
                            tempv = tempv.Normal();
                            var v = vecs[vc - 1].R();
                            cors[cc] = Math.Acos(tempv * v);
                            cc++;
                            var v2 = tempv.R();
                            cors[cc] = Math.Acos(v2 * vecs[0]);
                            cc++;
                            pts[pc++] = ps[0];
                            vecs[vc++] = tempv;
                        }
                        else
                            close = false;
                    }
                }
                // Each of the pc−1 segments owns two slots in points (one side) and two in normals
                // (the other side).
                int count = pc * 2;
                var points = new Grand.Point2d[count];
                var normals = new Grand.Point2d[count];
                //法线
                for (int i = 0; i < pc - 1; i++)//pc - 1 是 cors 的数量
                {
                    // Offsets each segment sideways by the half-width. Before joining, adjacent
                    // segments' edges meet only at the centre line.
                    tempv = new Grand.Vector2d(-vecs[i].Y, vecs[i].X);
                    tempv *= wide;

                    Grand.Point2d w = pts[i] + tempv;
                    points[i * 2] = w;
                    w = pts[i + 1] + tempv;
                    points[i * 2 + 1] = w;
                    w = pts[i] - tempv;
                    normals[i * 2] = w;
                    w = pts[i + 1] - tempv;
                    normals[i * 2 + 1] = w;
                }
                for (int i = 0; i < pc - 1; i++)
                {
                    if (i == 0)
                    {
                        // For a closed band, the seam at pts[0] is mitred. The first segment's
                        // start and the last segment's end share the computed corner on each side.
                        if (close && Math.Abs(cors[cc - 1]) > 0.001)
                        {
                            int p;
                            if (vecs[0] % vecs[vc - 1] > 0.0) p = -1;
                            else p = 1;
                            // The miter offset grows as the corner tightens. For example,
                            // half-width 2 and a corner angle of π/2 give off = 2/sin(π/2) = 2,
                            // scaled along the sum of the two directions. The sign p picks the
                            // side from the % of the two directions.
                            double off = wide / Math.Sin(Math.PI - cors[cc - 1]) * p;
                            var z = vecs[vc - 1].R();
                            Grand.Vector2d v = (vecs[0] + z) * off;

                            Grand.Point2d corner = pts[0] + v;
                            points[(pc - 1) * 2 - 1] = corner;//关闭图形~~！
                            points[0] = points[(pc - 1) * 2 - 1];

                            corner = pts[0] - v;
                            normals[(pc - 1) * 2 - 1] = corner;
                            normals[0] = normals[(pc - 1) * 2 - 1];
                        }
                    }
                    else
                    {
                        // Interior joins are mitred only when the stored angle exceeds 0.34 rad.
                        // Below that, each segment's quad keeps its own square end.
                        if (cors[i - 1] > 0.34)
                        {
                            int p;
                            if (vecs[i - 1] % vecs[i] > 0.0) p = -1;
                            else p = 1;
                            double off = wide / Math.Sin(Math.PI - cors[i - 1]) * p;
                            Grand.Vector2d v = (vecs[i - 1].R() + vecs[i]) * off;
                            Grand.Point2d corner = pts[i] - v;
                            points[i * 2] = corner;
                            points[i * 2 - 1] = points[i * 2];

                            corner = pts[i] + v;
                            normals[i * 2] = corner;
                            normals[i * 2 - 1] = normals[i * 2];
                        }
                    }
                }

                // One quad per segment. The corners go side A forward and side B backward, so the
                // quad's edges do not cross.
                for (int i = 0; i < pc - 1; i++)
                {
                    GL.glBegin(GL.GL_QUADS);
                    GL.glVertex2d(points[i * 2].X, points[i * 2].Y);
                    GL.glVertex2d(points[i * 2 + 1].X, points[i * 2 + 1].Y);
                    GL.glVertex2d(normals[i * 2 + 1].X, normals[i * 2 + 1].Y);
                    GL.glVertex2d(normals[i * 2].X, normals[i * 2].Y);
                    GL.glEnd();
                }
            }
        }

        /// <summary>
        /// Thin outline only; GL_LINE_LOOP closes it back to the first point when close is true.
        /// </summary>
        public virtual void DrawPolyline(IList<Grand.Point2d> ps, bool close)
        {
            if (ps != null && ps.Count >= 2)
            {
                GL.glBegin(close ? GL.GL_LINE_LOOP : GL.GL_LINE_STRIP);
                foreach (Grand.Point2d p in ps)
                    GL.glVertex2d(p.X, p.Y);
                GL.glEnd();
            }
        }

        public virtual void DrawPolyline(IList<Grand.Point3d> ps, bool close)
        {
            if (ps != null && ps.Count >= 2)
            {
                GL.glBegin(close ? GL.GL_LINE_LOOP : GL.GL_LINE_STRIP);
                foreach (Grand.Point3d p in ps)
                    GL.glVertex3d(p.X, p.Y, p.Z);
                GL.glEnd();
            }
        }

        //填充
        public virtual void FillPolyline(IList<Grand.Point2d> ps, double h, bool close)
        {
            // Builds a vertical wall over the outline by emitting each point at z = 0 and at z = h
            // as a quad strip. An empty list emits nothing.
            GL.glBegin(GL.GL_QUAD_STRIP);
            
            for (int i = 0; i < ps.Count; i++)
            {
                Grand.Point2d p = ps[i];
                GL.glVertex3d(ps[i].X, p.Y, 0);
                Grand.Point2d p1 = ps[i];
                GL.glVertex3d(ps[i].X, p1.Y, h);
            }

            // When closing, the first point is repeated unless the last point already equals it,
            // so a pre-closed outline does not get a zero-width quad.
            if (close)
            {
                Grand.Point2d p = ps[ps.Count - 1];
                if (ps[0] != p)
                {
                    Grand.Point2d p1 = ps[0];
                    GL.glVertex3d(ps[0].X, p1.Y, 0);
                    Grand.Point2d p2 = ps[0];
                    GL.glVertex3d(ps[0].X, p2.Y, h);
                }
            }
            GL.glEnd();
        }

        //填充
        public virtual void FillPolyline(IList<Grand.Point3d> ps)
        {
            // The 3D points are handed to Separate3D.Draw.
            Separate3D t = new Separate3D();
            t.Draw(ps);
        }

        public virtual void FillPolyline(IList<Grand.Point2d> ps)
        {
            // The 2D points are handed to Separate2D.Draw; the other solid-fill paths here end up
            // in this overload.
            var s = new Separate2D();
            s.Draw(ps);
        }

        public virtual void FillPolyline(IList<Grand.Point2d> ps, int type, double zoom)
        {
            // Types 1 to 3 hatch with one painter each. The painters report segments through the
            // callback, and each callback call adds one GL_LINES segment. Any other type falls
            // back to the solid fill.
            if (0 < type && type < 4)
            {
                GL.glBegin(GL.GL_LINES);
                switch (type)
                {
                    case 1:
                        PolylinePainterA.FillPolyline(ps, zoom, (p1, p2) =>
                            {
                                GL.glVertex2d(p1.X, p1.Y);
                                GL.glVertex2d(p2.X, p2.Y);
                                return false;
                            });
                        break;
                    case 2:
                        PolylinePainterB.FillPolyline(ps, zoom, (p1, p2) =>
                            {
                                GL.glVertex2d(p1.X, p1.Y);
                                GL.glVertex2d(p2.X, p2.Y);
                                return false;
                            });
                        break;
                    case 3:
                        PolylinePainterC.FillPolyline(ps, zoom, (p1, p2) =>
                            {
                                GL.glVertex2d(p1.X, p1.Y);
                                GL.glVertex2d(p2.X, p2.Y);
                                return false;
                            });
                        break;
                }
                GL.glEnd();
            }
            else
            {
                FillPolyline(ps);
            }
        }

        public virtual void FillPolyline(IList<PolyPoint> ps, int type, double zoom)
        {
            // Types 1 and 3 hatch the bulged outline itself. Type 2's hatch and the solid fill
            // take the outline with its arcs expanded into points.
            if (type == 1 || type == 3)
            {
                GL.glBegin(GL.GL_LINES);
                switch (type)
                {
                    case 1:
                        PolylinePainterA.FillPolyline(ps, zoom, (p1, p2) =>
                        {
                            GL.glVertex2d(p1.X, p1.Y);
                            GL.glVertex2d(p2.X, p2.Y);
                            return false;
                        });
                        break;
                    case 3:
                        PolylinePainterC.FillPolyline(ps, zoom, (p1, p2) =>
                        {
                            GL.glVertex2d(p1.X, p1.Y);
                            GL.glVertex2d(p2.X, p2.Y);
                            return false;
                        });
                        break;
                }
                GL.glEnd();
            }
            else
            {
                // The loop walks the vertices in pairs (j, i) with j trailing i by one and
                // starting at the last vertex. For three vertices it visits 2→0, 0→1 and 1→2, so
                // the closing segment is included and the output begins at the last vertex.
                var pts = new List<Grand.Point2d>();
                int i = 0;
                int j = ps.Count - 1;
                for (; i < ps.Count; )
                {
                    // A vertex with a nonzero C is expanded through AnalysisArc towards the next
                    // vertex. If fewer than two points come back, only the vertex itself is kept.
                    if (ps[j].C != 0)
                    {
                        var tp = ps[j];
                        var ap = Grand.Arc2d.AnalysisArc(tp.To2d(), ps[i].To2d(), ps[j].C, SUBDIVIDE);
                        if (ap == null || ap.Length < 2)
                            pts.Add(ps[j].To2d());
                        else
                            pts.AddRange(ap);
                    }
                    else
                        pts.Add(ps[j].To2d());
                    j = i++;
                }
                // Calls the point overload. Type 2 goes to PolylinePainterB there, and any other
                // type outside 1 to 3 goes to the solid fill.
                FillPolyline(pts, type, zoom);
            }
        }

        //绘制多边形，mod 多边形的方向，0 = 逆时针，1 = 顺时针
        public virtual void DrawPolygon(Polygon ps, int mod)
        {
            GL.FillPolygon(ps);
        }

        //绘制多边形列表，mod 多边形的方向，0 = 逆时针，1 = 顺时针
        public virtual void DrawPolygonList(PolygonList ps, int mod)
        {
            // Each polygon is drawn through the virtual DrawPolygon, so overrides of it apply to
            // lists too.
            foreach (var ll in ps)
                DrawPolygon(ll, mod);
        }

        static public void DrawLineString(Geometry g, String txt, Grand.Point2d sp, Grand.Point2d ep, double H, bool isfan, double yoff, double Xz)
        {
            // Centres the text on the midpoint of sp–ep, rotated along the segment. Reading flips
            // the direction when needed so the text never reads upside down.
            var fp = ep - sp;
            //中点
            var xp = fp * 0.5;
            sp += xp;
            fp = fp.Normal();
            var p = Reading(fp);
            fp *= p;
            // When isfan is false, the offset becomes −H − yoff, so the text box sits on the other
            // side of the line with its near edge yoff away.
            if (!isfan) yoff = -H - yoff;
            var v = fp.Rotate90() * yoff;
            sp += v;
            // Signed angle of the unit direction: acos gives 0..π, and the Y sign extends it to
            // −π..π. Alignment 1 centres the text horizontally on that point.
            var angle = Math.Acos(fp.X) * (fp.Y < 0 ? -1 : 1);
            var center = sp.To3d();
            g.DrawString(txt, center, H, angle, Xz, 1);
        }

        static public void DrawLineString(Geometry g, String txt, Grand.Point2d sp, Grand.Point2d ep, double H, double yoff, double Xz)
        {
            var fp = ep - sp;

            var xp = fp * 0.5;
            sp += xp;

            fp = fp.Normal();

            // Here the side offset is taken from the unflipped direction. When Reading flips it (p
            // = −1), the text is rotated by π, so yoff grows by H to keep the glyphs on the same
            // side of the line.
            var p = Reading(fp);

            if (p == -1) yoff += H;

            var v = fp.Rotate90() * yoff;
            sp += v;
            fp *= p;

            var angle = Math.Acos(fp.X) * (fp.Y < 0 ? -1 : 1);
            var center = sp.To3d();

            g.DrawString(txt, center, H, angle, Xz, 1);
        }

        static public void DrawLineString(Geometry g, String txt, Grand.Point2d sp, Grand.Point2d ep, double H,
            bool isMulti, double xoff, double yoff, double Xz, int alignment)
        {
            // Horizontal alignment picks the anchor on the segment: 1 is the midpoint, 2 is xoff
            // back from ep, and anything else is xoff forward from sp.
            var horizontalAlignment = alignment & 3;
            // Unlike DrawString, the vertical field is not masked. Only 0 and 2 shift the anchor
            // sideways by yoff, in opposite directions; 1 leaves it on the line.
            var verticalAlignment = alignment >> 2;
            var normal = (ep - sp).Normal();
            switch (horizontalAlignment)
            {
                case 1:
                    sp = new Grand.Point2d((sp.X + ep.X) * 0.5, (sp.Y + ep.Y) * 0.5);
                    break;
                case 2:
                    var v1 = normal * xoff;
                    sp = ep - v1;
                    break;
                default:
                    var v = normal * xoff;
                    sp += v;
                    break;
            }
            switch (verticalAlignment)
            {
                case 0:
                    var v = normal.Rotate90() * yoff;
                    sp += v;
                    break;
                case 2:
                    var v1 = normal.Rotate90() * yoff;
                    sp -= v1;
                    break;
            }
            // The same alignment value is passed on, so the glyph layout aligns around the anchor
            // chosen above. Unlike the other overloads, the angle is not flipped for readability
            // here.
            if (isMulti)
            {
                var center = sp.To3d();
                g.DrawMString(txt, center, H, normal.Angle(), Xz, alignment);
            }
            else
            {
                var center = sp.To3d();
                g.DrawString(txt, center, H, normal.Angle(), Xz, alignment);
            }
        }

        virtual public void DrawCircle(Grand.Point3d pt, double r)
        {
            // The push, translate and pop place the circle at pt without leaving the translation
            // in effect. VGL receives the radius, SUBDIVIDE and the GL begin, vertex and end
            // calls.
            PushMatrix();
            Translated(pt);
            VGL.DrawCircle(r, SUBDIVIDE, GL.glBegin, GL.glVertex2d, GL.glEnd);
            PopMatrix();
        }

        virtual public void FillCircle(Grand.Point3d pt, double r)
        {
            PushMatrix();
            Translated(pt);
            VGL.FillCircle(r, SUBDIVIDE, GL.glBegin, GL.glVertex2d, GL.glEnd);
            PopMatrix();
        }

        virtual public void DrawArc(Grand.Point3d circle, double r, double startangle, double endangle)
        {
            // The arc is turned into points using SUBDIVIDE. When fewer than two points come back,
            // nothing is drawn.
            Grand.Point2d[] ap = Grand.Arc2d.AnalysisArc(circle.To2d(), r, startangle, endangle, SUBDIVIDE);
            if (ap == null || ap.Length < 2)
                return;
            GL.glBegin(GL.GL_LINE_STRIP);
            GL.glVertex2d(ap[0].X, ap[0].Y);
            for (int i = 1; i < ap.Length; i++)
                GL.glVertex2d(ap[i].X, ap[i].Y);
            GL.glEnd();
        }

        /// <summary>
        /// Draws the arc from sp to ep as a thin line strip. When wide &gt; 1 it adds a band of
        /// that width centred on the arc.
        /// </summary>
        virtual public void DrawArc(Grand.Point2d sp, Grand.Point2d ep, double tu, double wide)
        {
            var ap = Grand.Arc2d.AnalysisArc(sp, ep, tu, SUBDIVIDE);
            if (ap == null || ap.Length < 2)
                return;
            GL.glBegin(GL.GL_LINE_STRIP);
            GL.glVertex2d(ap[0].X, ap[0].Y);
            for (int i = 1; i < ap.Length; i++)
                GL.glVertex2d(ap[i].X, ap[i].Y);
            GL.glEnd();
            if (wide <= 1)
                return;
            var garc = Grand.Arc2d.CreatorArc(sp, ep, tu);
            // When CreatorArc cannot build an arc, the band becomes a straight wide line between
            // the ends instead.
            if (!garc.HasValue)
            {
                DrawLine(sp, ep, wide, wide);
                return;
            }
            var arc = garc.Value;
            // Each arc point is pushed out from the centre and pulled in by the half-width in
            // proportion to the radius. For radius 10 and wide 4, kk = 0.2, so the band runs from
            // radius 8 to radius 12.
            double kk = (wide * 0.5) / arc.Radius;
            double kk1 = 1 + kk, kk2 = 1 - kk;
            GL.glBegin(GL.GL_QUAD_STRIP);
            Grand.Vector2d off = ap[0] - arc.Circle;
            GL.glVertex2d(arc.Circle + off * kk1);
            GL.glVertex2d(arc.Circle + off * kk2);
            for (int i = 1; i < ap.Length; i++)
            {
                off = ap[i] - arc.Circle;
                GL.glVertex2d(arc.Circle + off * kk1);
                GL.glVertex2d(arc.Circle + off * kk2);
            }
            GL.glEnd();
        }

        virtual public void DrawArc(Grand.Point2d sp, Grand.Point2d ep, double tu)
        {
            var ap = Grand.Arc2d.AnalysisArc(sp, ep, tu, SUBDIVIDE);
            if (ap == null || ap.Length < 2)
                return;

            GL.glBegin(GL.GL_LINE_STRIP);
            GL.glVertex2d(ap[0].X, ap[0].Y);
            for (int i = 1; i < ap.Length; i++)
                GL.glVertex2d(ap[i].X, ap[i].Y);
            GL.glEnd();
        }

        /// <summary>
        /// Rounds half away from zero for positive values by looking at the fractional part: 2.5 →
        /// 3 and 2.49 → 2. For negatives the fraction is never ≥ 0.5, so −2.7 → −2.
        /// </summary>
        static internal int TOVAL(double v)
        {
            double r = Math.Truncate(v);
            v -= r;
            if (v >= 0.5) r++;
            return (int)r;
        }

        /// <summary>
        /// Draws an aligned dimension for the vector v starting at sp: two extension lines, the
        /// dimension line, arrows or ticks, and the text. sp and v are passed by ref; on return, sp
        /// holds the midpoint of the dimension line and v the reversed extension direction.
        /// </summary>
        static public void DrawAlignedDim(Geometry e, ref Grand.Point2d sp, ref Grand.Vector2d v, String name, String txt, double line_off)
        {
            DimType dm;
            // An unknown or empty style name, or a null table, falls back to a new DimType.
            if (e.DimS != null && !string.IsNullOrEmpty(name) && e.DimS.ContainsKey(name))
                dm = e.DimS[name];
            else
                dm = new DimType();
            // The colour in effect on entry, restored by the last call.
            var r = e.LastColor_R;
            var g = e.LastColor_G;
            var b = e.LastColor_B;
            var a = e.LastColor_A;
            var ep = sp + v;
            var normal = v.Normal();
            // When the direction would read upside down, it is reversed and the two ends are
            // swapped. The dimension is then laid out left to right.
            var p = Reading(normal);
            Grand.Point2d temp_point;
            if (p < 0)
            {
                normal *= -1;
                temp_point = sp;
                sp = ep;
                ep = temp_point;
            }
            // Extension lines run perpendicular to the measured direction. The sign of line_off
            // decides the side, and its magnitude decides how far out the dimension line sits.
            var offset = new Grand.Vector2d(-normal.Y, normal.X);
            var line_dir = offset;
            if (line_off < 0) line_dir *= -1;
            // Extension lines begin StartOff away from the measured points and run BorderLen past
            // the dimension line.
            var so = Math.Abs(dm.StartOff);
            Grand.Vector2d temp_vec = line_dir * Math.Abs(line_off);
            temp_point = sp + temp_vec;
            Grand.Vector2d temp_vec2 = line_dir * Math.Abs(line_off);
            Grand.Point2d temp_point2 = ep + temp_vec2;
            Grand.Vector2d temp_vec3 = line_dir * so;
            Grand.Point2d temp_point3 = sp + temp_vec3;
            sp = temp_point3;
            Grand.Vector2d temp_vec4 = line_dir * so;
            ep += temp_vec4;
            Grand.Vector2d temp_vec5 = line_dir * Math.Abs(dm.BorderLen);
            Grand.Point2d temp_point4 = temp_point + temp_vec5;
            Grand.Vector2d temp_vec6 =  line_dir * Math.Abs(dm.BorderLen);
            Grand.Point2d temp_point5 = temp_point2 + temp_vec6;

            e.DrawLine(sp, temp_point4);
            e.DrawLine(ep, temp_point5);

            // The dimension line runs past both extension lines by LineLen.
            var len = Math.Abs(dm.LineLen);
            Grand.Vector2d temp_vec7 = normal * len;
            temp_point4 = temp_point - temp_vec7;
            Grand.Vector2d temp_vec8 = normal * len;
            temp_point5 = temp_point2 + temp_vec8;
            e.DrawLine(temp_point4, temp_point5);

            // A black arrow colour means "no colour set"; the current colour is then kept.
            if (dm.ArrowColor.R != 0 || dm.ArrowColor.G != 0 || dm.ArrowColor.B != 0)
                e.SetColor(dm.ArrowColor);

            if (dm.ArrowType == 1)
            {
                // Type 1 draws two tapered lines that start at width 0 on the dimension line's
                // ends and widen to ArrowSize·0.3334 over ArrowSize inward. Any other type draws a
                // short wide stroke across each end.
                var w = dm.ArrowSize * 0.1667 * 2;
                Grand.Vector2d temp_vec9 = normal * Math.Abs(dm.ArrowSize);
                Grand.Point2d arrow_point = temp_point + temp_vec9;
                e.DrawLine(temp_point, arrow_point, 0, w);
                Grand.Vector2d temp_vec10 = normal * Math.Abs(dm.ArrowSize);
                ep = temp_point2 - temp_vec10;
                e.DrawLine(temp_point2, ep, 0, w);
            }
            else
            {
                Grand.Vector2d temp_vec11 = normal.Rotate45() * Math.Abs(dm.ArrowSize);
                var o = Math.Abs(dm.ArrowSize) * 0.4;
                temp_point3 = temp_point + temp_vec11;
                temp_point4 = temp_point - temp_vec11;
                var z = o;
                e.DrawLine(temp_point3, temp_point4, z, z);
                ep = temp_point2 - temp_vec11;
                temp_point5 = temp_point2 + temp_vec11;
                var ep2 = temp_point5;
                var sp2 = ep;
                var h = o;
                e.DrawLine(ep2, sp2, h, h);
            }

            var length = v.Length();

            // Empty text is replaced by the measured length, rounded with TOVAL. The length is
            // scaled by Proportion unless Proportion is ≤ 0 or exactly 1: length 1234.6 with
            // Proportion 0.01 gives "12".
            if (string.IsNullOrEmpty(txt))
            {
                if (dm.Proportion <= 0 || dm.Proportion == 1)
                {
                    var val = TOVAL(length);
                    txt = val.ToString();
                }
                else
                    txt = TOVAL(length * dm.Proportion).ToString();
            }

            // The text anchor is the midpoint of the dimension line. sp and v are written back for
            // the caller before the text offset is applied.
            Grand.Vector2d temp_vec13 = normal * (length * 0.5);
            temp_point = temp_point + temp_vec13;
            sp = temp_point;
            v = line_dir * -1;

            // On the negative side the text moves out by its height plus TextOff. Otherwise it
            // moves by TextOff alone, so in both cases the text ends up just clear of the
            // dimension line.
            if (line_off < 0)
            {
                Grand.Vector2d temp_vec14 = line_dir * (dm.TextHeight + dm.TextOff);
                temp_point += temp_vec14;
            }
            else
            {
                Grand.Vector2d temp_vec15 = line_dir * dm.TextOff;
                temp_point += temp_vec15;
            }

            // Signed angle of the measured direction. Since Reading already ran, the text is
            // upright; alignment 1 centres it on the midpoint.
            var sign = normal.Y < 0 ? -1 : 1;
            var angle = Math.Acos(normal.X) * sign;

            if (dm.TextColor.R != 0 || dm.TextColor.G != 0 || dm.TextColor.B != 0)
                e.SetColor(dm.TextColor);

            var pt = temp_point.To3d();
            e.DrawString(txt, pt, dm.TextHeight, angle, dm.Xz, 1);
            // Restores the saved colour. This goes through SetColor, so it is skipped while the
            // colour is locked or when the saved colour is black.
            e.SetColor(r, g, b, a);
        }

        public static void DrawRotatedDim(Geometry e,
            DimType name,
            Grand.Point2d sp, Grand.Point2d ep, Grand.Point2d fp,
            String txt,
            double angle)
        {
            // A null style uses DimType.Default. This differs from the name-based overload, which
            // creates a new DimType.
            var dm = name ?? DimType.Default;
            var r = e.LastColor_R;
            var g = e.LastColor_G;
            var b = e.LastColor_B;
            var a = e.LastColor_A;

            var tempv = new Grand.Vector2d(1, 0);
            tempv = tempv.Rotate(angle);

            // The dimension line passes through fp at the given angle in radians. Both measured
            // points are projected onto it, and the projections become the dimension line's ends.
            var line = new Grand.Line2d(fp, tempv);

            //计算出角标左右两侧点投影在向量Vri上的位置
            var p_left = line.LatelyPoint(sp);
            var p_right = line.LatelyPoint(ep);
            //计算左右两侧线的方向
            var left_normal = (sp - p_left).Normal();
            var right_normal = (ep - p_right).Normal();
            //起始偏移
            var point = sp;
            var border = sp - p_left;
            Grand.Vector2d temp;
            // With a positive StartOff, the extension line starts that far from the measured point
            // towards the dimension line. If the point is closer to the line than StartOff, the
            // extension starts at the projection itself.
            if (dm.StartOff > 0)
            {
                double le = border.Length();
                if (le > dm.StartOff)
                {
                    temp = left_normal * dm.StartOff;
                    point -= temp;
                }
                else
                    point = p_left;
            }
            // The extension line continues BorderLen past the dimension line, away from the
            // measured point.
            temp = left_normal * dm.BorderLen;
            Grand.Point2d left_point = p_left - temp;
            e.DrawLine(point, left_point);

            point = ep;
            border = ep - p_right;
            if (dm.StartOff > 0)
            {
                double le = border.Length();
                if (le > dm.StartOff)
                {
                    temp = right_normal*dm.StartOff;
                    point -=temp;
                }
                else
                    point = p_right;
            }

            temp = right_normal * dm.BorderLen;
            left_point = p_right - temp;
            e.DrawLine(point, left_point);
            var direction = (p_right - p_left).Normal();

            //计算出标注线的左右两端点
            var temp1 = direction * dm.LineLen;
            // The dimension line is extended by LineLen past both projections.
            var right_point = p_right + temp1;
            temp = direction * dm.LineLen;
            var temp_left_point = p_left - temp;
            e.DrawLine(temp_left_point, right_point);
            //设置了箭头颜色则使用
            if (dm.ArrowColor.R != 0 || dm.ArrowColor.G != 0 || dm.ArrowColor.B != 0)
                e.SetColor(dm.ArrowColor);
            //标注类型为箭头则
            if (dm.ArrowType == 1)
            {
                // Arrowheads taper from width 0 at each projection to ArrowSize·0.3334 inward
                // along the line. These are the same proportions as in DrawAlignedDim.
                var val = dm.ArrowSize * 0.1667 * 2;
                var temp2 = direction * (Math.Abs(dm.ArrowSize));
                right_point = p_left + temp2;
                e.DrawLine(p_left, right_point, 0, val);
                temp2 = direction * Math.Abs(dm.ArrowSize);
                left_point = p_right - temp2;
                e.DrawLine(p_right, left_point, 0, val);
            }
            else
            {
                // Ticks: a wide stroke of width 0.4·ArrowSize across each end, along the
                // direction's Rotate45 result.
                var off = direction.Rotate45() * Math.Abs(dm.ArrowSize);
                var len = dm.ArrowSize * 0.4;

                var p1 = p_left - off;
                var p2 = p_left + off;

                var sp1 = p2;
                var ep1 = p1;
                var r1 = len;


                e.DrawLine(sp1, ep1, r1, r1);

                var p3 = p_right - off;
                var p4 = p_right + off;

                var sp2 = p4;
                var ep2 = p3;
                var r2 = len;
                e.DrawLine(sp2, ep2, r2, r2);
            }

            if (dm.TextColor.R != 0 || dm.TextColor.G != 0 || dm.TextColor.B != 0)
                e.SetColor(dm.TextColor);
            if (string.IsNullOrEmpty(txt))
            {
                // Empty text becomes the distance between the two projections, with the same
                // Proportion and TOVAL rules as in DrawAlignedDim.
                var l = (p_right - p_left).Length();
                if (dm.Proportion <= 0 || dm.Proportion == 1)
                    txt = TOVAL(l).ToString();
                else
                    txt = TOVAL(l * dm.Proportion).ToString();
            }

            var v = (p_right - p_left) * 0.5;
            point = p_left + v;
            // If the line direction would read upside down, the text angle is turned by π so it
            // stays upright. The offset for TextOff is taken from the flipped direction's
            // perpendicular.
            if (Reading(tempv) == -1)
            {
                tempv = tempv.R();
                angle -= Math.PI;
            }
            tempv = tempv.Rotate90();
            var tempc = tempv * dm.TextOff;
            var center = (point + tempc).To3d();
            e.DrawString(txt, center, dm.TextHeight, angle, dm.Xz, 1);
            e.SetColor(r, g, b, a);
        }

        public static void DrawRotatedDim(Geometry e, String name, Grand.Point2d sp, Grand.Point2d ep, Grand.Point2d fp, String txt, double angle)
        {
            // Resolves a style name the same way DrawAlignedDim does, then delegates to the
            // DimType overload.
            DimType dm;
            if (e.DimS != null && !string.IsNullOrEmpty(name) && e.DimS.ContainsKey(name))
                dm = e.DimS[name];
            else
                dm = new DimType();
            DrawRotatedDim(e, dm, sp, ep, fp, txt, angle);
        }

        /// <summary>
        /// Returns 1 when text along the unit vector n would read left to right, and −1 otherwise.
        /// Rightward vectors count except when almost straight down (Y &lt; −0.9986). Leftward or
        /// vertical vectors count only when almost straight up (Y &gt; 0.9986). For example, (0.05,
        /// −0.999) gives −1.
        /// </summary>
        public static int Reading(Grand.Vector2d n)
        {
            int p;
            if (n.X > 0)
            {
                if (n.Y < 0 && n.Y < -0.9986)
                    p = -1;
                else
                    p = 1;
            }
            else if (n.Y > 0 && n.Y > 0.9986)
                p = 1;
            else
                p = -1;
            return p;
        }

        /// <summary>
        /// Draws a GLU cylinder from sp to ep with radius sr at sp and er at ep. A zero-length axis
        /// draws nothing.
        /// </summary>
        public virtual void DrawCylinder(Grand.Point3d sp, Grand.Point3d ep, double sr, double er)
        {
            var dp = ep - sp;
            var h = dp.Length();
            if (h > 0)
            {
                // gluCylinder builds along +Z. The matrix rotates +Z onto the axis about vd, by
                // the axis's angle to Z converted to degrees.
                var vd = dp % Grand.Vector3d.ZAxis;
                var ag = dp.Angle(Grand.Vector3d.ZAxis);
                ag *= (180 / Math.PI);

                int div = 0;
                var r1 = (sr > er ? sr : er);
                // The slice count grows with the square of the larger radius. For example, r = 5
                // gives (int)(π·25·0.2) = 15 slices. There is one stack, since the radius only
                // varies linearly.
                div = (int)(Math.PI * r1 * r1 * 0.2);

                GL.glPushMatrix();
                GL.glTranslated(sp.X, sp.Y, sp.Z);
                GL.glRotated(-ag, vd.X, vd.Y, vd.Z);
                // A quadric is created and deleted on every call, so no GLU object outlives the
                // draw.
                IntPtr quadric = GL.gluNewQuadric();
                GL.gluCylinder(quadric, sr, er, h, div, 1);
                GL.gluDeleteQuadric(quadric);
                GL.glPopMatrix();
            }
        }

        /// <summary>
        /// Draws a tube of radius r along a 3D polyline. Each bend is rounded on radius cr = r +
        /// chamfer with eight short cylinders. ps needs at least two points.
        /// </summary>
        public static void DrawCylinderPolyline(Geometry g, IList<Grand.Point3d> ps, double r, double chamfer)
        {
            Grand.Point3d p = ps[0];
            Grand.Point3d tp = ps[1];
            // v1 points back along the incoming segment, so the angle ag between v1 and the
            // outgoing direction is π for a straight run and near 0 for a hairpin.
            var v1 = (ps[0] - tp).Normal();
            var v2 = new Grand.Vector3d();
            var v3 = new Grand.Vector3d();
            var v4 = new Grand.Vector3d();
            var cr = r + chamfer;
            var ct = new Grand.Point3d();
            var p1 = new Grand.Point3d();
            var pt = new Grand.Point3d();
            for (int i = 1; i < ps.Count - 1; i++)
            {
                pt = ps[i];
                var vt = ps[i + 1] - pt;
                v2 = vt.Normal();
                var ag = v2.Angle(v1);
                // Bends are rounded only when ag lies strictly between 0.02 and 3.14 rad. Nearly
                // straight or nearly reversed vertices get a plain straight piece.
                if (ag > 0.02 && ag < 3.14)
                {
                    ag *= 0.5;
                    // Tangent distance from the vertex to where the round starts and ends. For a
                    // right angle, ag = π/2 and the half angle is π/4, so tc = cr/tan(π/4) = cr.
                    var tc = cr / Math.Tan(ag);
                    //重点，已经算出两条直线相交需要取弧线的点
                    var tv = v1 * tc;
                    ct = ps[i] + tv;
                    var tp2 = v2 * tc;
                    var tp3 = ps[i] + tp2;
                    //绘制起始点到重点弧的方柱体
                    g.DrawCylinder(p, ct, r, r);
                    // The next straight piece will start where the round ends on the outgoing
                    // segment.
                    p = tp3;
                    // v4 is taken as the rotation axis. v3 from the rotated v1 is used to place
                    // the round's centre p1 at distance cr from ct.
                    v4 = v1 % v2;
                    v3 = v1.Rotate(v4, -(Math.PI / 2));
                    var v5 = v3 * cr;
                    p1 = ct - v5;//起始圆点

                    v5 = v3 * r;
                    ct += v5;//增加了r的长度 外部的垂直延伸后的点

                    // The round sweeps the turn angle π − ag in eight equal steps. For a right
                    // angle, each step is π/16.
                    ag = Math.PI - ag * 2;
                    var ag2 = 8;
                    ag /= ag2;
                    for (int i1 = 0; i1 < ag2; i1++)
                    {
                        v3 = v3.Rotate(v4, -ag);
                        var v6 = v3 * (cr + r);
                        var sub = p1 + v6;//子圆点
                        //绘制方体
                        var dv = ct - sub;
                        // Each step's cylinder is shifted sideways by r from the chord between
                        // successive points, so consecutive pieces share the tube's outer line.
                        var off = dv.Rotate(v4, -(Math.PI / 2)).Normal() * r;
                        var sub_off = sub - off;
                        var ct_off = ct - off;
                        g.DrawCylinder(ct_off, sub_off, r, r);
                        ct = sub;
                    }
                }
                else
                {
                    // Straight case: the tube continues to the vertex itself, and the next piece
                    // starts there.
                    var pp = ps[i];
                    g.DrawCylinder(p, pp, r, r);
                    p = ps[i];
                }
                v1 = v2.R();
            }
            // Finishes with a straight piece from the last round or vertex to the final point.
            var lt = ps[ps.Count - 1];
            g.DrawCylinder(p, lt, r, r);
        }

        /// <summary>
        /// Builds a seven-point path and draws it with DrawCylinderPolyline. The path runs around
        /// the corners pt+hn, pt+wn+hn and pt+wn, and ends in two angled ends near pt.
        /// </summary>
        public static void DrawGuJing(Geometry g, Grand.Point3d pt, Grand.Vector3d wn, Grand.Vector3d hn, int wg, double r, double chamfer)
        {
            // Normal of the plane spanned by wn and hn; the ends rotate about it and are pushed
            // apart along it.
            var zero = (wn % hn).Normal();
            // The ends start (r + chamfer)·1.475 back from pt along hn and along wn. From there
            // they run wg further than that distance at 45° to each direction.
            var z = (r + chamfer) * 1.475;
            var p = hn.Normal();
            var v = p * z;
            Grand.Point3d w1 = pt - v;

            p = p.Rotate(zero, -Math.PI / 4);
            v = p * (z + wg);

            Grand.Point3d h1 = w1 + v;

            p = wn.Normal();
            v = p * z;
            Grand.Point3d w2 = pt - v;

            p = p.Rotate(zero, Math.PI / 4);
            v = p * (z + wg);
            Grand.Point3d h2 = w2 + v;

            // The two ends are moved r in opposite directions along the plane normal, leaving them
            // 2r apart.
            v = zero * r;
            w1 -= v;
            h1 -= v;
            w2 += v;
            h2 += v;

            Grand.Point3d n = pt + hn;
            var vec = wn + hn;
            Grand.Point3d m = pt + vec;
            Grand.Point3d q = pt + wn;

            var ps = new Grand.Point3d[] { h1, w1, n, m, q, w2, h2 };
            DrawCylinderPolyline(g,ps,r,chamfer);
        }

        /// <summary>
        /// Sums the same glyph widths that DrawString uses to align text. A null string throws,
        /// because the loop enumerates it.
        /// </summary>
        public static double GetStringWidth(string txt, double H, double Xz)
        {
            double w = 0;
            foreach (char c in txt)
            {
                var sh = TextStyle.Default.GetShape(c);
                w += sh.GetWidth(H, Xz);
            }

            return w;
        }

        //==============================================
        public void FillFace(Grand.Point3d p1, Grand.Point3d p2, Grand.Point3d p3)
        {
            // A single GL triangle from three 3D points.
            GL.glBegin(GL.GL_TRIANGLES);
            GL.glVertex3d(p1.X, p1.Y, p1.Z);
            GL.glVertex3d(p2.X, p2.Y, p2.Z);
            GL.glVertex3d(p3.X, p3.Y, p3.Z);
            GL.glEnd();
        }

        public void FillRectangle(Grand.Point2d pt, double w, double h)
        {
            // Strip order (pt, +w, +h, +w+h) makes two triangles that together cover the
            // rectangle. Swapping the middle two vertices would leave a bow-tie instead.
            GL.glBegin(GL.GL_TRIANGLE_STRIP);
            GL.glVertex2d(pt.X, pt.Y);
            GL.glVertex2d(pt.X + w, pt.Y);
            GL.glVertex2d(pt.X, pt.Y + h);
            GL.glVertex2d(pt.X + w, pt.Y + h);
            GL.glEnd();
        }

        //==================================================
        protected void DrawPolylineW(Geometry g, IList<PolyPoint> ps, double wide, [MarshalAs(UnmanagedType.U1)] bool close)
        {
            // cx collects the indices of vertices that start an arc, and ivt collects every
            // vertex's point. Arcs are drawn as they are found; straight runs are drawn afterwards
            // between the arcs.
            var cx = new List<int>();
            var ivt = new List<Grand.Point2d>();
            for (int i = 0; i < ps.Count; i++)
            {
                var tp = ps[i];
                Grand.Point2d p = tp.Point();
                ivt.Add(p);

                // A vertex with a nonzero C draws an arc to the next vertex with DrawArc at the
                // same width.
                if (ps[i].C != 0)
                {
                    if (i == ps.Count - 1)
                    {//当是最后一个元素时
                        // On the last vertex, the arc goes back to the first point only when the
                        // outline is closed. Close is then cleared, so no straight closing segment
                        // is added later.
                        if (close)
                        {
                            var p1 = ps[i];
                            var p2 = ivt[0];
                            var p3 = ivt[ivt.Count - 1];
                            g.DrawArc(p3, p2, p1.C, wide);
                            close = false;
                        }
                    }
                    else
                    {
                        var p1 = ps[i];
                        var p2 = ps[i + 1].Point();
                        var p3 = ivt[i];
                        g.DrawArc(p3, p2, p1.C, wide);

                        cx.Add(i);
                    }
                }
            }
            // Without arcs, the whole outline is one wide polyline, closed if requested.
            if (cx.Count==0)
                g.DrawPolyline(ivt, wide, close);
            else
            {
                // For a closed outline, the straight run after the last arc wraps through the end
                // of the list back to the arc start cx[0], drawn as one open run.
                if (close)
                {
                    var tres = new List<Grand.Point2d>();
                    var temp = cx;
                    for (int i = temp[temp.Count- 1] + 1; i < ivt.Count; i++)
                    {
                        var p = ivt[i];
                        tres.Add(p);
                    }
                    for (int i = 0; i <= cx[0]; i++)
                    {
                        var p = ivt[i];
                        tres.Add(p);
                    }
                    g.DrawPolyline(tres, wide, false);
                }
                else
                {
                    // For an open outline, only the tail after the last arc is drawn here. A tail
                    // of fewer than two points draws nothing.
                    var tres = new List<Grand.Point2d>();
                    var temp = cx;
                    for (int i = temp[temp.Count-1] + 1; i < ivt.Count; i++)
                    {
                        var p = ivt[i];
                        tres.Add(p);
                    }
                    g.DrawPolyline(tres, wide, false);
                }

                // A −1 sentinel lets the first run start at index 0 when the first arc does not
                // start there.
                if (cx[0] != 0) cx.Insert(0, -1);
#region line
                // Draws the straight runs between consecutive arc starts, from just after one
                // arc's start to the next arc's start. For 5 points with arcs at 1 and 3 on an
                // open outline, cx becomes [−1, 1, 3], giving runs 0..1 and 2..3.
                for (int i = 0; i < cx.Count - 1; i++)
                {
                    //每一个的区间，只需要之前的
                    var tres = new List<Grand.Point2d>();
                    for (int k = cx[i] + 1; k <= cx[i + 1]; k++)
                    {
                        var p1 = ivt[k];
                        tres.Add(p1);
                    }
                    g.DrawPolyline(tres, wide, false);
                }
#endregion
            }
        }

        /// <summary>
        /// Draws the four side faces of a box xw by yw that rises length along Z from pt, without
        /// top or bottom. It draws only in 3D and only when g is exactly Geometry, not a subclass.
        /// </summary>
        public static void SquareColumn(Geometry g, System.Drawing.Color c,
            Grand.Point3d pt, double xw, double yw, double length)
        {
            if (g.is3D && g.GetType() == typeof(Geometry))
            {
                GL.glColor4ub(c.R, c.G, c.B, c.A);
                // Partly transparent colours (alpha 1 to 254) switch off the depth test and switch
                // on blending for the faces. Afterwards blending is switched off and the depth
                // test back on.
                if (c.A < 255 && c.A > 0)
                {
                    GL.glDisable(GL.GL_DEPTH_TEST);
                    GL.glEnable(GL.GL_BLEND);
                }
                // Each group of four vertices is one face: y = pt.Y, x = pt.X + xw, y = pt.Y + yw,
                // and then x = pt.X.
                GL.glBegin(GL.GL_QUADS);

                GL.glVertex3d(pt.X, pt.Y, pt.Z);
                GL.glVertex3d(pt.X + xw, pt.Y, pt.Z);
                GL.glVertex3d(pt.X + xw, pt.Y, pt.Z + length);
                GL.glVertex3d(pt.X, pt.Y, pt.Z + length);

                GL.glVertex3d(pt.X + xw, pt.Y, pt.Z);
                GL.glVertex3d(pt.X + xw, pt.Y + yw, pt.Z);
                GL.glVertex3d(pt.X + xw, pt.Y + yw, pt.Z + length);
                GL.glVertex3d(pt.X + xw, pt.Y, pt.Z + length);

                GL.glVertex3d(pt.X + xw, pt.Y + yw, pt.Z);
                GL.glVertex3d(pt.X, pt.Y + yw, pt.Z);
                GL.glVertex3d(pt.X, pt.Y + yw, pt.Z + length);
                GL.glVertex3d(pt.X + xw, pt.Y + yw, pt.Z + length);

                GL.glVertex3d(pt.X, pt.Y + yw, pt.Z);
                GL.glVertex3d(pt.X, pt.Y, pt.Z);
                GL.glVertex3d(pt.X, pt.Y, pt.Z + length);
                GL.glVertex3d(pt.X, pt.Y + yw, pt.Z + length);

                GL.glEnd();

                if (c.A < 255 && c.A > 0)
                {
                    GL.glDisable(GL.GL_BLEND);
                    GL.glEnable(GL.GL_DEPTH_TEST);
                }
            }
        }

        public static void Polygon3d(Geometry g, System.Drawing.Color c, IList<Grand.Point3d> ps)
        {
            // Same guard and transparency handling as SquareColumn, applied to one filled polygon.
            if (g.is3D && g.GetType() == typeof(Geometry))
            {
                GL.glColor4ub(c.R, c.G, c.B, c.A);
                if (c.A < 255 && c.A > 0)
                {
                    GL.glDisable(GL.GL_DEPTH_TEST);
                    GL.glEnable(GL.GL_BLEND);
                }
                GL.FillPolygon(ps);
                if (c.A < 255 && c.A > 0)
                {
                    GL.glDisable(GL.GL_BLEND);
                    GL.glEnable(GL.GL_DEPTH_TEST);
                }
            }
        }

        public void SetMaterial(System.Drawing.Color c)
        {
            // In 3D the colour goes to the front emission material, with each channel scaled to 0 to 1.
            if (!is3D) SetColor(c);
            else
            {
                // Unlike SetColor, this path ignores the colour lock and the black filter, keeps
                // the colour's alpha and does not update LastColor.
                var rgb = new float[]{c.R / 255.0f,c.G / 255.0f,c.B / 255.0f,c.A / 255.0f };
                GL.glMaterialfv(GL.GL_FRONT, GL.GL_EMISSION, rgb);
            }
        }

        /// <summary>
        /// Only this exact type changes GL state. Derived geometries leave the colour and depth
        /// test untouched. EndBlendColor turns the depth test back on in 3D, where frames use it.
        /// </summary>
        public static void SetBlendColor(Geometry g,Color c)
        {
            if (g.GetType() == typeof (Geometry))
            {
                GL.glColor4ub(c.R, c.G, c.B, c.A);
                GL.glDisable(GL.GL_DEPTH_TEST);
            }
        }

        public static void EndBlendColor(Geometry g)
        {
            // Meant to follow SetBlendColor. It only acts for the exact Geometry type, and it
            // switches off blending whether or not it was on.
            if (g.GetType() == typeof(Geometry))
            {
                GL.glDisable(GL.GL_BLEND);
                if (g.is3D) GL.glEnable(GL.GL_DEPTH_TEST);
            }
        }
    }
}
