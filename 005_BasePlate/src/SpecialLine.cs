/*
 * Lays out a run of parallel bars across the span from sp to ep and draws them with their ends and
 * labels. Bars computes every bar afresh from the span, the two boundary lines, the spec's spacing
 * and the start distance, so moving a grip or transforming reshapes the layout at once. Draw
 * labels the middle bar with the number, the count and spec, and the length range. WriteFiele and
 * ReadFiele must keep the same field order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// A local layout of bars (局部放样): bars at the spacing across the range from sp to ep, less
    /// the start distance at both sides, each running between the two boundary lines and on past
    /// them by LinVal and RinVal, so their lengths follow the boundaries.
    /// </summary>
    class SpecialLine : Entity
    {
        JB_2ZJ_JJ jbzj;
        Line2d l1, l2;
        Point2d sp, ep;
        string num = "";
        /// <summary>
        /// Heights of the number, spec and length texts, in that order; the setters keep each at
        /// least 10, so -5 becomes 10 and -300 becomes 300.
        /// </summary>
        int[] textH = { 200, 200, 100 };

        public SpecialLine()
        {
        }

        public SpecialLine(JB_2ZJ_JJ spec, Line2d l1, Line2d l2, Point2d sp, Point2d ep)
        {
            jbzj = spec;
            this.l1 = l1;
            this.l2 = l2;
            this.sp = sp;
            this.ep = ep;
        }

        [Browsable(false)]
        public JB_2ZJ_JJ JBZJ { get { return jbzj; } }

        [Category("钢筋"), DisplayName("编号")]
        public string NumString { get { return num; } set { num = (value ?? "").Trim(); } }

        [Category("钢筋"), DisplayName("起端伸入")]
        public int LinVal { get; set; }

        [Category("钢筋"), DisplayName("终端伸入")]
        public int RinVal { get; set; }

        [Category("钢筋"), DisplayName("起步距")]
        public int QbLong { get; set; }

        [Category("钢筋"), DisplayName("起端")]
        public SteelEnd LEnd { get; set; }

        [Category("钢筋"), DisplayName("终端")]
        public SteelEnd REnd { get; set; }

        [Category("钢筋文字"), DisplayName("编号字高")]
        public int TextHeight1 { get { return textH[0]; } set { textH[0] = Math.Max(10, Math.Abs(value)); } }

        [Category("钢筋文字"), DisplayName("钢筋字高")]
        public int TextHeight2 { get { return textH[1]; } set { textH[1] = Math.Max(10, Math.Abs(value)); } }

        [Category("钢筋文字"), DisplayName("长度字高")]
        public int TextHeight3 { get { return textH[2]; } set { textH[2] = Math.Max(10, Math.Abs(value)); } }

        /// <summary>The bars, from the side of sp: each from the first boundary to the second.</summary>
        public List<SegmentLine2d> Bars()
        {
            var bars = new List<SegmentLine2d>();
            var v = ep - sp;
            // The start distance is taken off both sides: a span of 1000 with QbLong 100 leaves a
            // range of 800, and a range below zero or a non-positive spacing gives no bars.
            double range = v.Length() - 2 * QbLong;
            if (range < 0 || jbzj.JJ <= 0)
                return bars;
            v = v.Normal();
            // r is square to the span, so each bar crosses it at right angles before meeting the
            // boundaries.
            var r = v.Rotate90();
            int n = Utility.GetSL((int)range, jbzj.JJ, 0.3);
            for (int i = 0; i < n; i++)
            {
                // Bars are spread evenly over the range, both outer ones on its edges: with range
                // 800, QbLong 100 and n = 5 they sit at 100, 300, 500, 700 and 900 along the span;
                // a single bar sits in the middle.
                var q = sp + v * (QbLong + (n > 1 ? range * i / (n - 1) : range / 2));
                var across = new Line2d(q, r);
                Point2d a = across.IntersectPoint(l1), b = across.IntersectPoint(l2);
                // d runs from the l1 crossing to the l2 crossing, so LinVal extends the bar past
                // l1 and RinVal past l2, whichever side of the span each boundary lies on.
                var d = (b - a).Normal();
                bars.Add(new SegmentLine2d(a - d * LinVal, b + d * RinVal));
            }
            return bars;
        }

        public override void Draw(Geometry g)
        {
            var bars = Bars();
            foreach (var b in bars)
            {
                g.DrawLine(b.StartPoint, b.EndPoint);
                var n = b.Vector().Normal();
                if (SteelEnd.isShowEnd)
                {
                    if (LEnd != null)
                        LEnd.DrawWg(g, b.StartPoint, n, n.Rotate90(), true, 0);
                    if (REnd != null)
                        REnd.DrawWg(g, b.EndPoint, n, n.Rotate90(), false, 0);
                }
            }
            // The span line is drawn even when there are no bars; only the labels need at least
            // one.
            g.DrawLine(sp, ep);
            if (bars.Count == 0)
                return;
            var lens = bars.Select(b => Utility.GetLen_1(b.Vector().Length())).ToList();
            // The labels go on bar Count/2: the third of five, and the third of four.
            var mid = bars[bars.Count / 2];
            g.EditText(0);
            Geometry.DrawLineString(g, num, mid.StartPoint, mid.EndPoint, textH[0], false, textH[0] * 0.3, 0.7);
            Geometry.DrawLineString(g, bars.Count + jbzj.ToString(), mid.StartPoint, mid.EndPoint, textH[1], true, textH[1] * 0.3, 0.7);
            // The length text is pushed out by 1.6 times the spec text's height so it stands
            // beyond that line; "~max" is added only when lengths differ, as in "L=1200~1500".
            Geometry.DrawLineString(g, "L=" + lens.Min() + (lens.Max() != lens.Min() ? "~" + lens.Max() : ""), mid.StartPoint, mid.EndPoint, textH[2], true, textH[1] * 1.6, 0.7);
        }

        public override bool ReceiveInput(string txt, object data)
        {
            // Typed text always becomes the bar number, trimmed, and is always accepted.
            NumString = txt;
            return true;
        }

        public override void GetGripPoints(List<Grip> grips)
        {
            grips.Add(new Grip(sp.To3d(), 0));
            grips.Add(new Grip(ep.To3d(), 1));
        }

        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            // Grip 0 moves sp; any other grip moves ep.
            if ((int)g.Data == 0)
                sp += offset.To2d();
            else
                ep += offset.To2d();
        }

        public override void Transform(Matrax3d m)
        {
            sp = sp.Transform(m);
            ep = ep.Transform(m);
            // The boundaries are rebuilt from a moved point and a transformed direction, so they
            // stay matched to the moved span.
            l1 = new Line2d(l1.Point.Transform(m), m * l1.Vector);
            l2 = new Line2d(l2.Point.Transform(m), m * l2.Vector);
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            jbzj.Write(f);
            // Each boundary is stored as two points, its base and base plus direction, which
            // ReadFiele reads back in the same order.
            foreach (var p in new[] { l1.Point, l1.Point + l1.Vector, l2.Point, l2.Point + l2.Vector, sp, ep })
                f.WritePoint2d(p);
            f.WriteString(num);
            f.WriteInt32(LinVal);
            f.WriteInt32(RinVal);
            f.WriteInt32(QbLong);
            foreach (var e in new[] { LEnd, REnd })
            {
                f.WriteBool(e != null);
                if (e != null)
                    e.WriteFiele(f);
            }
            foreach (var h in textH)
                f.WriteInt32(h);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            jbzj = JB_2ZJ_JJ.Read(f);
            l1 = new Line2d(f.ReadPoint2d(), f.ReadPoint2d());
            l2 = new Line2d(f.ReadPoint2d(), f.ReadPoint2d());
            sp = f.ReadPoint2d();
            ep = f.ReadPoint2d();
            num = f.ReadString();
            LinVal = f.ReadInt32();
            RinVal = f.ReadInt32();
            QbLong = f.ReadInt32();
            // A true flag precedes each end's own data; false means no end.
            LEnd = f.ReadBool() ? SteelEnd.InFiele(f) : null;
            REnd = f.ReadBool() ? SteelEnd.InFiele(f) : null;
            for (int i = 0; i < textH.Length; i++)
                textH[i] = f.ReadInt32();
        }
    }
}
