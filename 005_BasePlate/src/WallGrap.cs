using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// A wall's rebar: the wall between SPoint and EPoint (its axis) and Width across, with the bar
    /// lines it holds (the horizontal bars of each face, a tie line or a stirrup), its name and its
    /// tie spec (拉钩). The bars are drawn, moved and saved with it; the material list takes its
    /// bars, the vertical bars that fall in it and its ties.
    /// </summary>
    class WallGrap : Entity
    {
        List<SteelLine> lines = new List<SteelLine>();
        Point2d sp, ep;
        uint width, height;
        string name = "", laGou = "";
        int textHeight = 100;

        public WallGrap()
        {
        }

        public WallGrap(Point2d sp, Point2d ep, uint width, uint height)
        {
            this.sp = sp;
            this.ep = ep;
            this.width = width;
            this.height = height;
        }

        [Browsable(false)]
        public Point2d SPoint { get { return sp; } }

        [Browsable(false)]
        public Point2d EPoint { get { return ep; } }

        [Category("墙"), DisplayName("编号")]
        public string Name { get { return name; } set { name = (value ?? "").Trim(); } }

        [Category("墙"), DisplayName("墙宽")]
        public uint Width { get { return width; } set { width = value; } }

        [Category("墙"), DisplayName("层高")]
        public uint Height { get { return height; } set { height = value; } }

        [Category("墙"), DisplayName("拉钩")]
        public string LaGou { get { return laGou; } set { laGou = LaGouFormat(value); } }

        [Category("墙"), DisplayName("字高")]
        public int TextHeight { get { return textHeight; } set { textHeight = Math.Max(10, Math.Abs(value)); } }

        /// <summary>A tie spec as "A6@600" (grade, diameter, spacing); "" when it has no spacing.</summary>
        public static string LaGouFormat(string s)
        {
            var v = JB_ZJ_JJ.Extract(ref s);
            return v.HasValue && v.Value.JJ > 0 && (float)v.Value.ZJ > 0 ? v.Value.ToString() : "";
        }

        [Browsable(false)]
        public int SteelLineCount { get { return lines.Count; } }

        public void AddSteelLine(SteelLine s)
        {
            lines.Add(s);
        }

        public void RemoveSteelLine(SteelLine s)
        {
            lines.Remove(s);
        }

        public SteelLine PickSteelLine(int i)
        {
            return lines[i];
        }

        /// <summary>The wall's bar nearest the picked point, or null for a wall without bars.</summary>
        public SteelLine PickSteelLine(Editor t, Point3d pt)
        {
            var p = pt.To2d();
            return lines.OrderBy(s => (new SegmentLine2d(s.StartPoint, s.EndPoint).DistLatelyPoint(p) - p).Length()).FirstOrDefault();
        }

        /// <summary>
        /// Sets the count and the grade and diameters of the bars: sl and zj for the horizontal
        /// bars (and a stirrup), tsl and tzj for the tie line ("拉筋："); null leaves that value.
        /// True when a bar changed.
        /// </summary>
        public bool Modify(int? sl, JB_2ZJ? zj, int? tsl, JB_2ZJ? tzj)
        {
            bool done = false;
            foreach (var s in lines)
            {
                bool tie = s.BZstring.StartsWith("拉筋");
                int? n = tie ? tsl : sl;
                JB_2ZJ? z = tie ? tzj : zj;
                var j = s.JBZJ;
                if (n.HasValue)
                    j.SL = (uint)Math.Max(0, n.Value);
                if (z.HasValue)
                    j = new SL_2JB_2ZJ((int)j.SL, z.Value.JB1, (float)z.Value.ZJ1, z.Value.JB2, (float)z.Value.ZJ2);
                if (!j.Equals(s.JBZJ))
                {
                    s.JBZJ = j;
                    done = true;
                }
            }
            if (done)
                Created();
            return done;
        }

        /// <summary>
        /// Where the line of vertical bars p runs in the wall's outline (the axis, half the width to
        /// each side), that part is added to wl; false when it misses the wall.
        /// </summary>
        public bool Intersect(WallGrapPoint p, List<SegmentLine2d> wl)
        {
            var u = (ep - sp).Normal();
            var a = p.StartPoint;
            var d = p.EndPoint - a;
            double h = width / 2.0, t0 = 0, t1 = 1;
            // Along the axis, then across it: place of a, change over a→b, and the two bounds.
            foreach (var f in new[] { new[] { u * (a - sp), u * d, 0, (ep - sp).Length() }, new[] { u.Rotate90() * (a - sp), u.Rotate90() * d, -h, h } })
            {
                if (Math.Abs(f[1]) < 1e-9)
                {
                    if (f[0] < f[2] - 1e-6 || f[0] > f[3] + 1e-6)
                        return false;
                    continue;
                }
                double ta = (f[2] - f[0]) / f[1], tb = (f[3] - f[0]) / f[1];
                t0 = Math.Max(t0, Math.Min(ta, tb));
                t1 = Math.Min(t1, Math.Max(ta, tb));
            }
            if (t1 - t0 < 1e-9)
                return false;
            wl.Add(new SegmentLine2d(a + d * t0, a + d * t1));
            return true;
        }

        /// <summary>True when the vertical bar stands in the wall's outline.</summary>
        public bool Intersect(WallGrapPoint.LIJIN_DATA d)
        {
            var u = (ep - sp).Normal();
            double x = u * (d.PT - sp), y = u.Rotate90() * (d.PT - sp);
            return x >= -1e-6 && x <= (ep - sp).Length() + 1e-6 && Math.Abs(y) <= width / 2.0 + 1e-6;
        }

        /// <summary>
        /// The rows of the wall's own bars: one per bar line (two where it alternates two
        /// diameters, the first taking the odd bar), with its length and its two ends.
        /// </summary>
        public void GetLiaoBiao_1(List<object> ls)
        {
            foreach (var s in lines)
            {
                var j = s.JBZJ;
                int n2 = j.is2ZJ ? (int)j.SL / 2 : 0;
                ls.Add(Row(s, new JB_ZJ(j.JB1, (Grand.ZJ)j.ZJ1), (int)j.SL - n2));
                if (n2 > 0)
                    ls.Add(Row(s, new JB_ZJ(j.JB2, (Grand.ZJ)j.ZJ2), n2));
            }
        }

        static JianTu Row(SteelLine s, JB_ZJ jb, int sl)
        {
            return new JianTu
            {
                JB = jb,
                SL = sl,
                BZ = s.BZstring,
                LEN = new[] { Utility.GetLen_1(s.Length).ToString() },
                LWG = Wg(s.LEnd),
                RWG = Wg(s.REnd)
            };
        }

        /// <summary>An end as a row gives it: "B" and its legs' lengths, or a fixed kind (S, T, ...) alone.</summary>
        static string[] Wg(SteelEnd e)
        {
            if (e == null)
                return null;
            if (e.Hook.DataType > 0)
                return new[] { e.ToString() };
            return new[] { "B" }.Concat(Enumerable.Range(0, e.Hook.Count).Select(i => e.Hook[i].Min.ToString())).ToArray();
        }

        /// <summary>
        /// The ties (拉钩) as a table row (name, shape, length, spec, count, note): across the wall
        /// between its faces less 20 each, at the tie spacing along each part of the wall that
        /// vertical bars run in (wl) and up the storey height less 100, as the horizontal bars are
        /// counted. None without a tie spec or vertical bars.
        /// </summary>
        public void GetLiaoBiao_2(List<object> ls, List<SegmentLine2d> wl)
        {
            JB_ZJ_JJ v = laGou;
            if (v.JJ <= 0 || wl.Count == 0)
                return;
            int along = wl.Sum(s => Utility.GetSL(Utility.GetLen_1(s.Vector().Length()), v.JJ, 0.3));
            var b = new BookOutputF();
            b.Start();
            b.JBZJ = new JB_2ZJ(v.JB, v.ZJ);
            b.SL = along * Utility.GetSL((int)height - 100, v.JJ, 0.3);
            b.AddLength((SLength)((int)width - 40));
            b.BeiZhu = "拉钩" + v;
            b.End();
            ls.AddRange(b.ToList());
        }

        public override void Draw(Geometry g)
        {
            foreach (var s in lines)
                s.Draw(g);
            if (name != "")
                Geometry.DrawLineString(g, name, sp, ep, textHeight, true, 0, 0.5);
        }

        public override void Transform(Matrax3d m)
        {
            sp = sp.Transform(m);
            ep = ep.Transform(m);
            foreach (var s in lines)
                s.Transform(m);
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WritePoint2d(sp);
            f.WritePoint2d(ep);
            f.WriteInt32((int)width);
            f.WriteInt32((int)height);
            f.WriteString(name);
            f.WriteString(laGou);
            f.WriteInt32(textHeight);
            f.WriteInt32(lines.Count);
            foreach (var s in lines)
                s.WriteFiele(f);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            sp = f.ReadPoint2d();
            ep = f.ReadPoint2d();
            width = (uint)f.ReadInt32();
            height = (uint)f.ReadInt32();
            name = f.ReadString();
            laGou = f.ReadString();
            textHeight = f.ReadInt32();
            lines = new List<SteelLine>();
            for (int i = f.ReadInt32(); i > 0; i--)
            {
                var s = new SteelLine();
                s.ReadFiele(f);
                lines.Add(s);
            }
        }
    }
}
