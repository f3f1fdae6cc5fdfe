/*
 * Turns line data into SteelLine records. PuddleLineData stores a line's start and end points plus
 * extra hook points at each end, and MaoGu lengthens unfinished ends by an evaluated length.
 * PuddleLineGroup wraps each segment of a plane as a PuddleLine. Its GetSteel greedily partitions
 * those lines into LineGroup instances. Each group merges compatible lines whose lengths change
 * steadily into one SteelLine and hands it to a shared callback, with end codes built from the
 * hook types and lengths of the group's first and last lines.
 */
using Grand;
using System.Collections.Generic;
using System.Linq;

namespace BasePlate
{
    /// <summary>
    /// Collects PuddleLines that can be drawn as a single SteelLine. Every SteelLine built by
    /// NewSteel goes to AddSteel, including the ones emitted in the middle of grouping by add2.
    /// </summary>
    class LineGroup
    {
        public List<PuddleLine> PS;
        public System.Action<SteelLine> AddSteel;
        public int SL;
        public LineGroup(System.Action<SteelLine> ad)
        {
            PS = new List<PuddleLine>();
            SL = 1;
            AddSteel = ad;
        }
        /// <summary>
        /// The first line is always accepted. A later line must match the first line's isX, JB and
        /// Layer, and share its Number[1]. Its Number[0] may be at most 2 above the last line's,
        /// and its left and right hook type codes must equal the last line's. Once two lines are
        /// held, add2 decides.
        /// </summary>
        public bool Add(PuddleLine p)
        {
            if (PS.Count == 0)
            {
                PS.Add(p);
                return true;
            }
            if (p.isX != PS[0].isX || p.JB != PS[0].JB || p.Layer != PS[0].Layer)
            {
                return false;
            }
            if (p.Number[1] != PS[0].Number[1] || p.Number[0] > PS[PS.Count - 1].Number[0] + 2)
            {
                return false;
            }
            if (p.LWgType[0] != PS.Last().LWgType[0] || p.RWgType[0] != PS.Last().RWgType[0])
            {
                return false;
            }
            if (PS.Count < 2)
            {
                PS.Add(p);
                return true;
            }
            return add2(p);
        }
        /// <summary>
        /// Compares each length index across the last two lines and the new one. cha1 is the
        /// previous step and cha2 the new step, and all three Lens arrays are indexed by ls1's
        /// length.
        /// </summary>
        private bool add2(PuddleLine p)
        {
            var ls1 = PS[PS.Count - 2].Lens();
            var ls2 = PS[PS.Count - 1].Lens();
            var ln = p.Lens();
            for (int i = 0; i < ls1.Length; i++)
            {
                int cha1 = ls2[i] - ls1[i];
                int cha2 = ln[i] - ls2[i];
                // A break means the step changed by more than 11 or reversed sign. Lengths
                // 100,110,120 give steps 10 and 10 and are accepted. Lengths 100,110,95 give steps
                // 10 and -15, and because 95 is 15 from 110 the line is rejected.
                if (System.Math.Abs(cha2 - cha1) > 11 || (cha1 > 0 && cha2 < 0) || (cha1 < 0 && cha2 > 0))
                {
                    bool soo = true;
                    for (int j = 0; j < ls1.Length; j++)
                    {
                        if (System.Math.Abs(ln[j] - ls2[j]) > 10)
                        {
                            soo = false;
                            break;
                        }
                    }
                    // The new line is within 10 of the last line at every index, so the group is
                    // split. Lengths 100,130,135 break on steps 30 and 5. The group [100] is
                    // emitted as steel, and the group restarts as [130,135].
                    if (soo)
                    {
                        var p2 = PS[PS.Count - 1];
                        PS.RemoveAt(PS.Count - 1);
                        NewSteel();
                        PS.Clear();
                        PS.Add(p2);
                        PS.Add(p);
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            PS.Add(p);
            return true;
        }
        /// <summary>
        /// An empty group produces nothing. One line gives a bar from its own start to its end in
        /// 2D.
        /// </summary>
        public void NewSteel()
        {

            if (PS.Count == 0)
            {
                return;
            }
            SteelLine a = null;
            var ggf = new SL_2JB_2ZJ(PS.Count, (JB)PS[0].JB.JB, (ZJ)(float)PS[0].JB.ZJ, 0, (ZJ)0f);
            if (PS.Count == 1)
            {
                a = new SteelLine(ggf, PS[0].SPt.To2d(), PS[0].EPt.To2d(), 0.5);
            }
            else
            {
                // Several lines are drawn as one bar, from the midpoint of the first and last
                // start points to the midpoint of the first and last end points.
                var l1 = new SegmentLine2d(PS[0].SPt.To2d(), PS.Last().SPt.To2d());
                var l2 = new SegmentLine2d(PS[0].EPt.To2d(), PS.Last().EPt.To2d());
                var p1 = l1.MidPoint;
                var p2 = l2.MidPoint;
                a = new SteelLine(ggf, p1, p2, 0.5);
                int len1 = PS[0].Len;
                int len2 = PS.Last().Len;
                // The lengths of the first and last lines are recorded only when they differ by
                // more than 20. For example, 1000 and 1030 set CustomLen_1 = 1000 and CustomLen_2
                // = 1030.
                if (System.Math.Abs(len1 - len2) > 20)
                {
                    a.CustomLen_1 = (uint)len1;
                    a.CustomLen_2 = (uint)len2;
                }
            }
            a.LEnd = WgEnd(true);
            a.REnd = WgEnd(false);
            a.Layer = PS[0].Layer;
            // The colour depends only on whether the layer name contains the marker text.
            a.Color = a.Layer.Contains("加强筋") ? System.Drawing.Color.Red : System.Drawing.Color.Magenta;
            AddSteel(a);
        }
        /// <summary>
        /// Builds the end code for one side from the first line's hook type. ss[0] selects the code
        /// form and ss[1] supplies a number in most forms. A type code of 0, or any code not
        /// listed, gives null.
        /// </summary>
        public SteelEnd WgEnd(bool isL)
        {
            if (PS.Count == 0)
            {
                return null;
            }
            int[] ss = isL ? PS[0].LWgType : PS[0].RWgType;
            if (ss[0] == 0)
            {
                return null;
            }
            int[] lens1 = isL ? PS[0].SLens() : PS[0].ELens();
            int[] lens2 = isL ? PS.Last().SLens() : PS.Last().ELens();
            if (ss[0] == 2 || ss[0] == 4)//直段
            {
                // A length from the last line is written only when it differs from the first
                // line's by more than 25, and otherwise 0 is written. With ss[1] = 10 and lengths
                // 300 and 340 the result is "WGB10*300*340".
                int zj2 = System.Math.Abs(lens1[0] - lens2[0]) > 25 ? lens2[0] : 0;
                return SteelEnd.NewEnd($"WGB{ss[1]}*{lens1[0]}*{zj2}");
            }
            else if (ss[0] == 8 || ss[0] == 12)//水平弯折
            {
                int zj2 = System.Math.Abs(lens1[0] - lens2[0]) > 25 ? lens2[0] : 0;
                int zj3 = System.Math.Abs(lens1[1] - lens2[1]) > 25 ? lens2[1] : 0;
                return SteelEnd.NewEnd($"HWGB{lens1[0]}*{zj2}*{lens1[1]}*{zj3}");
            }
            else if (ss[0] == 6)//向上弯折带数字
            {
                int zj2 = System.Math.Abs(lens1[0] - lens2[0]) > 25 ? lens2[0] : 0;
                int zj3 = System.Math.Abs(lens1[1] - lens2[1]) > 25 ? lens2[1] : 0;
                return SteelEnd.NewEnd($"WG{ss[1]}*{lens1[0]}*{zj2}*{lens1[1]}*{zj3}");
            }
            else if (ss[0] == 14)//向下弯折带数字
            {
                int zj2 = System.Math.Abs(lens1[0] - lens2[0]) > 25 ? lens2[0] : 0;
                int zj3 = System.Math.Abs(lens1[1] - lens2[1]) > 25 ? lens2[1] : 0;
                return SteelEnd.NewEnd($"HWG{ss[1]}*{lens1[0]}*{zj2}*{lens1[1]}*{zj3}");
            }
            else if (ss[0] == 61)//向上收缩弯折带数字带负值
            {
                int zj2 = System.Math.Abs(lens1[0] - lens2[0]) > 25 ? lens2[0] : 0;
                int zj3 = System.Math.Abs(lens1[1] - lens2[1]) > 25 ? lens2[1] : 0;
                int zj4 = System.Math.Abs(lens1[2] - lens2[2]) > 25 ? lens2[2] : 0;
                // In this form the third length of the first line is written negated.
                return SteelEnd.NewEnd($"WGB{ss[1]}*{lens1[0]}*{zj2}*{lens1[1]}*{zj3}*{-lens1[2]}*{zj4}");
            }
            else if (ss[0] == 16)//水平收缩弯折带数字带负值
            {
                int zj2 = System.Math.Abs(lens1[0] - lens2[0]) > 25 ? lens2[0] : 0;
                int zj3 = System.Math.Abs(lens1[1] - lens2[1]) > 25 ? lens2[1] : 0;
                int zj4 = System.Math.Abs(lens1[2] - lens2[2]) > 25 ? lens2[2] : 0;
                return SteelEnd.NewEnd($"HWGB{ss[1]}*{lens1[0]}*{zj2}*{lens1[1]}*{zj3}*{lens1[2]}*{zj4}");
            }
            return null;
        }
    }
    /// <summary>
    /// A list of PuddleLines built from a plane's segments. GetSteel turns the list into steel.
    /// </summary>
    class PuddleLineGroup : List<PuddleLine>
    {
        public PuddleLineGroup()
        {

        }
        /// <summary>
        /// Each segment is lengthened through MaoGu before it is wrapped. The wrapper is therefore
        /// built from the already extended end points.
        /// </summary>
        public PuddleLineGroup(PuddlePlane pf, double maxZ, string maoLong, int h)
        {
            foreach (var s in pf.Segments)
            {
                s.MaoGu(maxZ, maoLong, h);
                Add(new PuddleLine(s));
            }
        }
        /// <summary>
        /// Works on a copy, so the group itself keeps all its lines. Each pass seeds a new
        /// LineGroup with the first remaining line and then tries every later line in order. Any
        /// line that is accepted is removed, so the outer loop ends once every line has joined some
        /// group.
        /// </summary>
        public List<SteelLine> GetSteel()
        {
            var list = this.ToList();
            var liss = new List<SteelLine>();
            System.Action<SteelLine> ass = j => liss.Add(j);
            while (list.Count > 0)
            {
                var lg = new LineGroup(ass);
                lg.Add(list[0]);
                list.RemoveAt(0);
                for (int i = 0; i < list.Count; i++)
                {
                    if (lg.Add(list[i]))
                    {
                        list.RemoveAt(i);
                        // Stepping back keeps the index on the element that shifted into the
                        // removed slot.
                        i--;
                    }
                }
                // Emits the group's final run. Earlier runs may already have been emitted by
                // splits inside add2.
                lg.NewSteel();
            }
            return liss;

        }
    }
    /// <summary>
    /// Holds one line from SPt to EPt. Its Number array keeps two byte-sized indices, so values
    /// above 255 wrap when cast.
    /// </summary>
    class PuddleLineData
    {

        public Point3d SPt, EPt;
        /// <summary>
        /// Extra points appended after the start and the end, forming a polyline at each side. They
        /// are null until the first point is added.
        /// </summary>
        public Point3d[] SWg, EWg;
        public List<PuddlePlane> Flats;
        /// <summary>
        /// Set once an end has been extended, so MaoGu skips that end afterwards.
        /// </summary>
        public bool Sstatus, Estatus;
        public byte[] Number;
        public bool isX;
        public string Layer;
        public JB_ZJ JB;
        public PuddleLineData()
        {
            Flats = new List<PuddlePlane>();
            Number = new byte[2];
            Layer = "";
        }
        public PuddleLineData(Point3d sp, Point3d ep, JB_ZJ jb, int n0, int n1, bool isx, string txt)
        {
            Flats = new List<PuddlePlane>();
            Number = new byte[2];
            Layer = "";
            SPt = sp;
            EPt = ep;
            JB = jb;
            Number[0] = (byte)n0;
            Number[1] = (byte)n1;
            isX = isx;
            Layer = txt;
        }
        /// <summary>
        /// A point equal to the current outer start point is ignored. Otherwise the array grows by
        /// one, and the new point becomes the outer start.
        /// </summary>
        public void AddStartPoint(Point3d pt)
        {
            if (pt == this.StartPoint)
            {
                return;
            }
            if (SWg == null)
            {
                SWg = new Point3d[] { pt };
            }
            else
            {
                int ky = SWg.Length;
                System.Array.Resize(ref SWg, ky + 1);
                SWg[ky] = pt;
            }
        }
        public void AddEndPoint(Point3d pt)
        {
            if (pt == EndPoint)
            {
                return;
            }
            if (EWg == null)
            {
                EWg = new Point3d[] { pt };
            }
            else
            {
                int ky = EWg.Length;
                System.Array.Resize(ref EWg, ky + 1);
                EWg[ky] = pt;
            }
        }
        public Point3d StartPoint
        {
            get
            {
                // The outermost start point is the last appended hook point, or SPt when there is
                // none. The setter moves that same point.
                return SWg == null ? SPt : SWg[SWg.Length - 1];
            }
            set
            {
                if (SWg != null)
                {
                    SWg[SWg.Length - 1] = value;
                }
                else
                {
                    SPt = value;
                }
            }
        }
        public Point3d EndPoint
        {
            get
            {
                return EWg == null ? EPt : EWg[EWg.Length - 1];
            }
            set
            {
                if (EWg != null)
                {
                    EWg[EWg.Length - 1] = value;
                }
                else
                {
                    EPt = value;
                }
            }
        }
        /// <summary>
        /// The last start-side segment, pointing outward: SPt to the first hook point, or the last
        /// two hook points. Without hooks it runs from EPt to SPt, which still points out past the
        /// start.
        /// </summary>
        public SegmentLine3d StartLine
        {
            get
            {
                if (SWg != null)
                {
                    if (SWg.Length == 1)
                    {
                        return new SegmentLine3d(SPt, SWg[0]);
                    }
                    else
                    {
                        return new SegmentLine3d(SWg[SWg.Length - 2], SWg[SWg.Length - 1]);
                    }
                }
                else
                {
                    return new SegmentLine3d(EPt, SPt);
                }
            }
        }
        /// <summary>
        /// The same as StartLine at the end side, pointing outward past the end.
        /// </summary>
        public SegmentLine3d EndLine
        {
            get
            {
                if (EWg != null)
                {
                    if (EWg.Length == 1)
                    {
                        return new SegmentLine3d(EPt, EWg[0]);
                    }
                    else
                    {
                        return new SegmentLine3d(EWg[EWg.Length - 2], EWg[EWg.Length - 1]);
                    }
                }
                else
                {
                    return new SegmentLine3d(SPt, EPt);
                }
            }
        }
        /// <summary>
        /// Only ends that already have hook points and are not yet extended are processed. An end
        /// counts as high when its Z is above maxZ - 1.
        /// </summary>
        public void MaoGu(double maxZ, string maoLong, int h)
        {
            if (!Sstatus && SWg != null)
            {
                AddMaoGu(true, StartPoint.Z > maxZ - 1, maoLong, h);
            }
            if (!Estatus && EWg != null)
            {
                AddMaoGu(false, EndPoint.Z > maxZ - 1, maoLong, h);
            }
        }
        /// <summary>
        /// The length comes from evaluating the maoLong expression with JB.ZJ. It is laid along the
        /// outward direction of the end's last segment.
        /// </summary>
        public void AddMaoGu(bool isS, bool isV, string maoLong, int h)
        {
            var ly = isS ? this.StartLine : EndLine;
            double len = Exp.Eval(maoLong, false, "when", JB.ZJ);
            var v = ly.Vector().Normal();
            var v2 = v * len;
            if (isV)
            {
                // High ends whose extension rises more than h + 10 are split. For example, length
                // 400 going straight up with h = 250 meets the plane at (0,0,250). The end is
                // raised by 250, then a new point is added 400 - 250 = 150 further along the line
                // direction. The remainder is never below 50.
                if (v2.Z > h + 10)
                {
                    bool status = false;
                    var jp = new Line3d(default(Point3d), v).Intersection(Vector3d.ZAxis, new Point3d(0, 0, h), ref status);
                    if (status)
                    {
                        if (isS)
                        {
                            this.StartPoint += jp.ToVector();
                            Sstatus = true;
                        }
                        else
                        {
                            EndPoint += jp.ToVector();
                            Estatus = true;
                        }
                        var len2 = System.Math.Max(50, v2.Length() - jp.ToVector().Length());
                        if (len2 > 40)
                        {
                            // The remainder runs parallel to SPt→EPt. On the start side it is
                            // reversed, so that it points away from the line.
                            v = (EPt - SPt).Normal() * len2;
                            if (isS)
                            {
                                v = v.R();
                            }
                            if (isS)
                            {
                                AddStartPoint(StartPoint + v);
                            }
                            else
                            {
                                AddEndPoint(EndPoint + v);
                            }
                        }
                        return;
                    }
                }
            }
            // In every other case, including when no intersection is found, the end point is moved
            // along the full extension and marked as done.
            if (isS)
            {
                StartPoint += v2;
                Sstatus = true;
            }
            else
            {
                EndPoint += v2;
                Estatus = true;
            }
        }
    }
}
