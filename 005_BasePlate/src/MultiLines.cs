using System;
using System.Collections.Generic;
using System.Linq;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// A bar bent along a polyline (多线), as the joining tool makes it from lines and arcs that
    /// meet end to end: its vertices (each with the bulge of the segment it starts, and whether a
    /// joint of two pieces of stock sits there), its spec, name and remark. A joint's grip shows
    /// the lengths of the pieces on either side and slides the joint along the bar; the schedule
    /// gets one row with the side lengths and the shape.
    /// </summary>
    class MultiLines : Entity
    {
        /// <summary>The unit lengths are shown and typed in: decimal places taken off the stored millimetres (0: millimetres).</summary>
        internal static int UNTI;

        /// <summary>A vertex, and whether a joint sits there; a polyline's vertex converts to one without.</summary>
        internal struct MPT
        {
            public PolyPoint P;
            public bool Joint;

            public static implicit operator MPT(PolyPoint p)
            {
                return new MPT { P = p };
            }
        }

        internal MPT[] Points = new MPT[0];
        /// <summary>The kind of both ends, sent with the row as their type (0: plain ends, none sent).</summary>
        internal int MEndType;
        internal SL_JB_ZJ JBZJ = "1A8";
        internal string Name = "";
        internal string BZText = "";
        double width = 1;

        public MultiLines()
        {
        }

        public MultiLines(DbPolyline p)
        {
            Points = Enumerable.Range(0, p.Count).Select(i => (MPT)p.P_Point(i)).ToArray();
            if (p.Colsed && p.Count > 1)
                Points = Points.Concat(new[] { (MPT)new PolyPoint(p.Point(0)) }).ToArray();
            width = p.LineWidth;
            Layer = p.Layer;
            Color = p.Color;
        }

        /// <summary>Length of the segment that starts at vertex i, along its arc when it has a bulge.</summary>
        double SegLength(int i)
        {
            Point2d a = Points[i].P.To2d(), b = Points[i + 1].P.To2d();
            var arc = Points[i].P.C == 0 ? null : Arc2d.CreatorArc(a, b, Points[i].P.C);
            return arc == null ? (b - a).Length() : arc.Value.Length();
        }

        /// <summary>The lengths between the ends and the joints, in order; at least one piece.</summary>
        List<double> Pieces()
        {
            var res = new List<double> { 0 };
            for (int i = 0; i + 1 < Points.Length; i++)
            {
                res[res.Count - 1] += SegLength(i);
                if (Points[i + 1].Joint)
                    res.Add(0);
            }
            return res;
        }

        /// <summary>
        /// Puts a joint on the straight segment passing within reach of pt, at the nearest point of
        /// it. False when no segment passes there or the point is a vertex already.
        /// </summary>
        internal bool AddJeTou(Point2d pt)
        {
            double reach = Math.Max(width, 10);
            for (int i = 0; i + 1 < Points.Length; i++)
            {
                if (Points[i].P.C != 0)
                    continue;
                var s = new SegmentLine2d(Points[i].P.To2d(), Points[i + 1].P.To2d());
                var q = s.DistLatelyPoint(pt);
                if ((q - pt).Length() > reach)
                    continue;
                if ((q - s.StartPoint).Length() < 1 || (q - s.EndPoint).Length() < 1)
                    return false;
                var ps = Points.ToList();
                ps.Insert(i + 1, new MPT { P = new PolyPoint(q), Joint = true });
                Points = ps.ToArray();
                return true;
            }
            return false;
        }

        public override void Draw(Geometry g)
        {
            if (Points.Length < 2)
                return;
            g.DrawPolyline(Points.Select(m => m.P).ToList(), width, false);
            foreach (var m in Points.Where(m => m.Joint))
                g.DrawCircle(m.P.To3d(), Math.Max(width, 30));
            g.EditText(2);
            Geometry.DrawLineString(g, (Name != "" ? Name + " " : "") + JBZJ.RepString + (BZText != "" ? " " + BZText : ""), Points[0].P.To2d(), Points[1].P.To2d(), 150, width + 50, 0.7);
        }

        public override void GetGripPoints(List<Grip> grips)
        {
            var pieces = Pieces();
            int k = 0;
            for (int i = 0; i < Points.Length; i++)
            {
                if (!Points[i].Joint)
                {
                    grips.Add(new Grip(this, Points[i].P.To3d(), i));
                    continue;
                }
                var g = new MulJeTouGrip(this, Points[i].P.To3d(), (Points[i].P.To2d() - Points[i - 1].P.To2d()).Normal(), i, k, (int)Math.Round(pieces[k]));
                k++;
                if (k == pieces.Count - 1)
                    g.Right = (int)Math.Round(pieces[k]);
                grips.Add(g);
            }
        }

        /// <summary>A vertex moves with its grip; a joint slides along its segment, staying between its neighbours.</summary>
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            var j = g as MulJeTouGrip;
            int i = j != null ? j.ID1 : (int)g.Data;
            var p = Points[i].P.To2d();
            if (j == null)
                p += offset.To2d();
            else
            {
                Point2d a = Points[i - 1].P.To2d(), b = Points[i + 1].P.To2d();
                var n = (b - a).Normal();
                var t = Math.Max(1, Math.Min((b - a).Length() - 1, n * (p - a) + n * offset.To2d()));
                p = a + n * t;
            }
            Points[i].P.X = p.X;
            Points[i].P.Y = p.Y;
        }

        /// <summary>Label 2 takes the spec, with a name before it ("A1 2B12") and a remark after it.</summary>
        public override bool ReceiveInput(string txt, object data)
        {
            if (!(data is int) || (int)data != 2)
                return false;
            txt = JB.Replace(txt, false).Trim();
            int p = txt.IndexOf(' ');
            string name = p > 0 ? txt.Substring(0, p) : "";
            if (name != "" && SL_JB_ZJ.Extract(ref name) == null)
                txt = txt.Substring(p + 1);
            else
                name = "";
            var jb = SL_JB_ZJ.Extract(ref txt, true);
            if (jb == null)
                return false;
            JBZJ = jb.Value;
            Name = name;
            BZText = txt.Replace("\n", " ").Trim();
            return true;
        }

        /// <summary>One row: spec, name, remark, the lengths of the sides (joints do not break a side) and the shape.</summary>
        public void SendOut(BookOutput bk)
        {
            bk.Start();
            bk.SLJBZJ = JBZJ;
            bk.Name = Name;
            bk.BeiZhu = BZText;
            double side = 0;
            for (int i = 0; i + 1 < Points.Length; i++)
            {
                side += SegLength(i);
                if (i + 2 == Points.Length || !Points[i + 1].Joint)
                {
                    bk.AddLength((int)Math.Round(side));
                    side = 0;
                }
            }
            foreach (var m in Points.Where(m => !m.Joint))
                bk.AddPoint(m.P.X, m.P.Y, m.P.C);
            if (MEndType != 0)
            {
                bk.SetLwg(MEndType.ToString());
                bk.SetRwg(MEndType.ToString());
            }
            bk.End();
        }

        public override void Transform(Matrax3d m)
        {
            for (int i = 0; i < Points.Length; i++)
            {
                var p = Points[i].P.To2d().Transform(m);
                Points[i].P.X = p.X;
                Points[i].P.Y = p.Y;
            }
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteDouble(width);
            f.WriteInt32(MEndType);
            JBZJ.Write(f);
            f.WriteText(Name);
            f.WriteText(BZText);
            f.WriteInt32(Points.Length);
            foreach (var m in Points)
            {
                f.WritePolyPoint(m.P);
                f.WriteBool(m.Joint);
            }
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            width = f.ReadDouble();
            MEndType = f.ReadInt32();
            JBZJ = f.ReadObject<SL_JB_ZJ>();
            Name = f.ReadText();
            BZText = f.ReadText();
            Points = new MPT[f.ReadInt32()];
            for (int i = 0; i < Points.Length; i++)
                Points[i] = new MPT { P = f.ReadPolyPoint(), Joint = f.ReadBool() };
        }
    }
}
