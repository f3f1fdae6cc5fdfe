/*
 * Replays Snow drawing entities into a connected CAD document. DrawCADTool.Draw takes the last
 * Snow selection or asks for one, then asks for a base point in Snow. InCAD connects to CAD, asks
 * for an insertion point there and draws each entity through an OutGeometry. OutGeometry overrides
 * the PrintingGeometry drawing calls: each maps its points through C, creates a CAD line, polyline
 * or text through Document, and applies the current color and, when set, the current layer.
 * Circles and arcs are built as polylines with bulges.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Snow;
using ToCAD;
using Grand;
using Entity = ToCAD.Entity;
using Utility = ToCAD.Utility;

namespace BasePlate
{
    /// <summary>
    /// 几何输出
    /// </summary>
    partial class OutGeometry : PrintingGeometry
    {
        private Point2d minPt;
        /// <summary>
        /// CAD-side offset that every C overload adds after applying worldMatrax.
        /// </summary>
        private Point2d CadPt;
        /// <summary>
        /// Layer given to each new entity; when it is empty, the entity's layer is left as created.
        /// </summary>
        private string Layer;

        /// <summary>
        /// Draws into the connected CAD drawing: the point sp of this drawing lands on the CAD
        /// point cp.
        /// </summary>
        public OutGeometry(Point2d sp, Point2d cp, Dictionary<string, DimType> dims)
            : base(null, sp, sp, new Point2d(1, 1), 0, 1, 1, dims)
        {
            minPt = sp;
            CadPt = cp;
            Layer = "";
            // Moves sp to the origin so that adding CadPt afterwards places it on cp. Example:
            // sp=(100,50) and cp=(1000,2000) map the point (110,60) to (1010,2010).
            worldMatrax = Matrax3d.CreateTranslated(new Vector3d(-sp.X, -sp.Y, 0));
        }
        /// <summary>
        /// 设置Layer
        /// </summary>
        /// <param name="v"></param>
        public void SetLayer(string v)
        {
            Layer = v;
        }

        private void SetLayer(Entity e)
        {
            if (Layer == "") return;
            e.Layer = Layer;
        }

        private Point2d C(double x,double y)
        {
            // Applies whatever worldMatrax holds at the time of the call, then shifts the result
            // by CadPt.
            var pt = worldMatrax * new Point2d(x, y);
            return new Point2d(pt.X + CadPt.X, pt.Y + CadPt.Y);
        }
        private Point2d C(Point2d pt)
        {
            pt = worldMatrax * pt;
            return new Point2d(pt.X + CadPt.X, pt.Y + CadPt.Y);
        }
        private Point2d C(Point3d pt)
        {
            pt = worldMatrax * pt;
            return new Point2d(pt.X + CadPt.X, pt.Y + CadPt.Y);
        }
        public override void DrawLine(double x1, double y1, double x2, double y2)
        {
            // Nothing is emitted unless isPrinting is set.
            if (!isPrinting) return;

            var p1 = C(x1 , y1);
            var p2 = C(x2 , y2);

            Entity line = Document.AddLine(p1.X, p1.Y , p2.X, p2.Y);
            // Each CAD entity takes its true color from the RGB of mColor.
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            SetLayer(line);
        }

        public override void DrawLine(Point3d fsp, Point3d fep)
        {
            if (!isPrinting) return;

            var p1 = C(fsp);
            var p2 = C(fep);

            Entity line = Document.AddLine(p1.X, p1.Y, p2.X, p2.Y);
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            SetLayer(line);
        }

        public override void DrawLine(Point2d sp, Point2d ep)
        {
            if (!isPrinting) return;
            sp = C(sp);
            ep = C(ep);
            Entity line = Document.AddLine(sp.X, sp.Y, ep.X, ep.Y);
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            SetLayer(line);
        }

        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {
            if (!isPrinting) return;

            sp = C(sp);
            ep = C(ep);

            // A two-vertex polyline lets the start and end widths differ; set_Width(0, ...) sets
            // the widths of segment 0.
            double[] vs = new double[] { sp.X, sp.Y, ep.X, ep.Y };
            Entity line = Document.AddPolyline(vs);
            line.ConstantWidth = 0;
            line.set_Width(0, new double[] { startW, endW });
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            SetLayer(line);
        }

        public override void DrawString(string txt, Point3d fpt, double H, double A, double Xz, int alignment)
        {
            if (!isPrinting||string.IsNullOrWhiteSpace(txt)) return;
            var pt = C(fpt);
            Entity tx = Document.AddText(txt, pt.X, pt.Y, H);
            // The text direction goes through worldMatrax, so any rotation in the current matrix
            // is added to angle A.
            var rat =worldMatrax * new Vector2d(Math.Cos(A), Math.Sin(A));
            tx.Rotation = rat.Angle();
            tx.ScaleFactor = Xz;
            tx.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            tx.StyleName = "Tssdeng";
            // alignment packs the horizontal mode in bits 0-1 and the vertical mode in the bits
            // above. Example: 6 gives i=2 and j=1, so HorizontalAlignment becomes 2 and
            // VerticalAlignment becomes 2.
            int i = alignment & 0x3;//水平
            int j = alignment >> 2;//垂直
            //0 个左端点,1 个中心,2个右端点,
            //补充值, 4个左上角,8个左下角,12baseLine线
            if (i > 0) tx.HorizontalAlignment = i;
            if (j > 0) tx.VerticalAlignment = j + 1;

            //设置了这时，画字符的时候不会重写设置位置
            if (i > 0 || j > 0)
                tx.TextAlignmentPoint = new double[] { pt.X, pt.Y, 0 };

            SetLayer(tx);
        }

        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (!isPrinting||string.IsNullOrWhiteSpace(txt)) return;
            // Text without a newline goes straight to DrawString.
            var txs =txt.Split('\n');
            if (txs.Length == 1)
            {
                DrawString(txs[0], pt, H, A, Xz, alignment);
                return;
            }

            // The matrix is moved to pt and turned by A, so the lines are placed at local offsets
            // and drawn at angle 0; PopMatrix restores the matrix afterwards.
            PushMatrix();
            Translated(pt);
            Rotated(new Vector3d(0,0,1),A);
            Point3d fpt = new Point3d();
            double dv = H *0.2;
            int i = alignment & 0x3;//水平
            int j = alignment >> 2;//垂直
            if (j > 0)
            {
                // Block height is n lines plus gaps of 0.2H. Example: 3 lines with H=10 give
                // H0=34; with j==1 the bottom line starts at y=-17 and the lines sit at -17, -5
                // and 7; any other nonzero j starts at -34.
                double H0 = txs.Length * H + (txs.Length-1) * dv;
                fpt.Y -= j == 1 ? H0 / 2 : H0;
            }
            // Lines are drawn from last to first while moving upward, so the first line ends up on
            // top.
            for (int k = txs.Length-1; k >= 0; k--)
            {
                DrawString(txs[k], fpt, H, 0, Xz, i);
                fpt.Y += H + dv;
            }

            PopMatrix();
        }

        public override void DrawPolyline(IList<Point3d> ps, bool close)
        {
            // Fewer than two points draws nothing; the vertices are packed as x,y pairs into one
            // flat array.
            if (!isPrinting || ps == null || ps.Count < 2) return;
            double[] vs = new double[ps.Count * 2];
            int k = 0;
            for (int i = 0; i < ps.Count; i++)
            {
                var pt = C(ps[i]);
                vs[k++] = pt.X;
                vs[k++] = pt.Y;
            }

            Entity line = Document.AddPolyline(vs);
            // This overload and the next one use a constant width of 1.
            line.ConstantWidth = 1;
            line.Closed = close;
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            SetLayer(line);
        }

        public override void DrawPolyline(IList<Point2d> ps, bool close)
        {
            if (!isPrinting || ps == null || ps.Count < 2) return;
            double[] vs = new double[ps.Count * 2];
            int k = 0;
            for (int i = 0; i < ps.Count; i++)
            {
                var pt = C(ps[i]);
                vs[k++] = pt.X;
                vs[k++] = pt.Y;
            }

            Entity line = Document.AddPolyline(vs);
            line.ConstantWidth = 1;
            line.Closed = close;
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            SetLayer(line);
        }

        public override void DrawPolyline(IList<Point2d> ps, double wide,bool close)
        {
            if (!isPrinting || ps == null || ps.Count < 2) return;
            double[] vs = new double[ps.Count * 2];
            int k = 0;
            for (int i = 0; i < ps.Count; i++)
            {
                var pt = C(ps[i]);
                vs[k++] = pt.X;
                vs[k++] = pt.Y;
            }

            Entity line = Document.AddPolyline(vs);
            line.ConstantWidth = wide;
            line.Closed = close;
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            SetLayer(line);
        }

        public override void DrawPolyline(IList<PolyPoint> ps, double wide, bool close)
        {
            if (!isPrinting || ps == null || ps.Count < 2) return;
            double[] vs = new double[ps.Count * 2];
            int k = 0;
            for (int i = 0; i < ps.Count; i++)
            {
                var pt = C(ps[i].Point());
                vs[k++] = pt.X;
                vs[k++] = pt.Y;
            }

            Entity line = Document.AddPolyline(vs);
            line.ConstantWidth = wide;
            line.Closed = close;
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            //设置凸度
            for (int i = 0; i < ps.Count; i++)
            {
                line.SetBulge(i, ps[i].C);
            }
            
            SetLayer(line);
        }
        public override void FillPolyline(IList<Point2d> ps)
        {
        }

        public override void DrawCircle(Point3d pf, double r)
        {
            if (!isPrinting) return;
            var pt = C(pf);
            // A circle is a closed two-vertex polyline through the left and right points; bulge 1
            // turns each segment into a half circle.
            double[] vs = new double[] { pt.X-r, pt.Y, pt.X+r, pt.Y };
            Entity line = Document.AddPolyline(vs);
            line.ConstantWidth = 0;
            line.SetBulge(0, 1);
            line.SetBulge(1, 1);
            line.Closed = true;
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            SetLayer(line);
        }

        public override void FillCircle(Point3d pf, double R)
        {
            if (!isPrinting) return;
            var pt = C(pf);
            // A centerline radius of R/2 with width R makes the band reach from the center out to
            // radius R, giving a filled disk. Example: R=10 puts the vertices 5 to either side and
            // uses width 10.
            double R2 = Math.Abs(R / 2);
            double[] vs = new double[] { pt.X - R2, pt.Y, pt.X + R2, pt.Y };
            Entity line = Document.AddPolyline(vs);
            line.ConstantWidth = R;
            line.SetBulge(0, 1);
            line.SetBulge(1, 1);
            line.Closed = true;
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            SetLayer(line);
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu)
        {
            // Draws the arc with zero width.
            DrawArc(sp, ep, tu, 0);
        }

        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide)
        {
            if (!isPrinting) return;

            sp = C(sp);
            ep = C(ep);

            double[] vs = new double[] { sp.X, sp.Y, ep.X, ep.Y };
            Entity line = Document.AddPolyline(vs);
            line.ConstantWidth = wide;
            // tu is the bulge of the single segment, so its sign and size set the arc's direction
            // and sweep.
            line.SetBulge(0, tu);
            line.Color = Apption.GetTrueColor(mColor.R, mColor.G, mColor.B);
            SetLayer(line);
        }

    }

    static class DrawCADTool
    {
        /// <summary>
        /// 画到CAD中
        /// </summary>
        /// <param name="t"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Draw(Editor t)
        {
            // An earlier Snow selection is reused; only when there is none is the user asked to
            // select.
            var es = t.GetLastSelectionSet();
            if (es == null)
            {
                var r1 = t.SelectEntityS("请选择对象", null);
                if (r1.Status != PromptStatus.OK)
                    return;
                es = r1.Value;
            }
            // The Snow-side point picked here becomes sp of OutGeometry, the point that lands on
            // the CAD insertion point.
            var r = t.GetPoint("请选择插入点");
            if (r.Status != PromptStatus.OK)
                return;
            InCAD(es, r.Value.To2d());
        }

        /// <summary>
        /// 回到CAD中画出图形
        /// </summary>
        /// <param name="EntityS"></param>
        /// <param name="CADPT"></param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void InCAD(Snow.Entity[] EntityS, Point2d CADPT)
        {
            // Stops if the CAD connection fails; the second insertion point is then picked in CAD.
            if (!Apption.Connect(true, true))
                return;
            double[] xy = Utility.GetPoint("请选择输出插入点");
            if (xy == null)
                return;
            Point2d inPt = new Point2d(xy[0], xy[1]);
            // No dimension styles are passed to OutGeometry.
            OutGeometry outG = new OutGeometry(CADPT, inPt, null);

            foreach (Snow.Entity en in EntityS)
            {
                // A non-blank layer is registered in Layers and set on outG; a blank one resets
                // outG to "" so that the previous entity's layer is not carried over.
                if (!string.IsNullOrWhiteSpace(en.Layer))
                {
                    Layers.Add(en.Layer);
                    outG.SetLayer(en.Layer);
                }
                else
                    outG.SetLayer("");
                outG.SetColor(en.Color);
                // The entity draws itself through outG, which turns each drawing call into CAD
                // entities.
                en.Draw(outG);
            }
        }

    }
}
