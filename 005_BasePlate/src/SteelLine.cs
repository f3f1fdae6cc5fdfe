using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using Earth;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>How the stock pieces of a bar are joined (cast from the settings' number).</summary>
    public enum JointType
    {
        Daje,
        Danmian,
        Shuangmian,
        Zhijie
    }

    /// <summary>
    /// A joint of a bar: X is its distance from the previous joint (the first from the bar's
    /// start), Len the overlap of the two pieces, BW the half of it on each side.
    /// </summary>
    class Joint
    {
        public JointType Type;
        public int Len;
        public double X;

        public Joint(JointType type, int len, double x)
        {
            Type = type;
            Len = len;
            X = x;
        }

        public double BW
        {
            get { return Len / 2.0; }
        }
    }

    /// <summary>
    /// A bar end: a hook or bend, or a fixed kind (S, FS, T, F). It is Earth's SteelHook, which it
    /// carries: legs parsed from text ("90~150", "150", "90~300+90~200"), the length by diameter
    /// with the bend deductions, its text and its file form.
    /// </summary>
    [TypeConverter(typeof(SteelEndConverter))]
    class SteelEnd
    {
        /// <summary>Bars draw their ends themselves; when off, a selected bar's grip draws them.</summary>
        internal static bool isShowEnd = true;
        internal readonly SteelHook Hook;

        internal SteelEnd(SteelHook hook)
        {
            Hook = hook;
        }

        /// <summary>The end a text gives, or null (no end) for blank or unreadable text.</summary>
        internal static SteelEnd NewEnd(string txt)
        {
            SteelHook h = string.IsNullOrWhiteSpace(txt) ? null : SteelHook.Creator(txt);
            return h == null ? null : new SteelEnd(h);
        }

        internal static SteelEnd Copy(SteelEnd e)
        {
            return e == null ? null : new SteelEnd(e.Hook.Clone());
        }

        internal static bool Identical(SteelEnd a, SteelEnd b)
        {
            return SteelHook.Equals(a == null ? null : a.Hook, b == null ? null : b.Hook);
        }

        internal static SteelEnd InFiele(SnowFile f)
        {
            return new SteelEnd(SteelHook.Read(f));
        }

        internal void WriteFiele(SnowFile f)
        {
            Hook.Write(f);
        }

        /// <summary>Length the end adds to a bar of diameter zj.</summary>
        internal int Length(int zj)
        {
            return Hook.GetLength(zj);
        }

        /// <summary>The end's number in the table: how many legs it has.</summary>
        internal int GetNumber()
        {
            return Hook.Count;
        }

        /// <summary>The legs' lengths joined by ';', read from the tip at a left end, from the bar at a right one.</summary>
        internal string GetLens(bool isR)
        {
            var ls = Enumerable.Range(0, Hook.Count).Select(i => Hook[i].LenString());
            return string.Join(";", isR ? ls : ls.Reverse());
        }

        /// <summary>
        /// Draws the legs from pt, outward along n at the right end and against it at the left,
        /// with their lengths beside them.
        /// </summary>
        internal void DrawWg(Geometry g, Point2d pt, Vector2d n, Vector2d n2, bool isL, int w)
        {
            var d = isL ? n.R() : n;
            var ps = new List<Point2d> { pt };
            Hook.GetPoints(ps, pt, d, false);
            if (ps.Count > 1)
                g.DrawPolyline(ps, w, false);
            Hook.DrawText(g, 100, pt, d, isL, w + 20);
        }

        public override string ToString()
        {
            return Hook.GetText();
        }
    }

    /// <summary>One leg turned by angle to one side.</summary>
    class SteelEnd_1 : SteelEnd
    {
        public SteelEnd_1(int len, int angle, bool side)
            : base(new SteelHook(side ? angle : -angle, len))
        {
        }

        /// <summary>A square leg on the side of the length's sign.</summary>
        public SteelEnd_1(int len)
            : base(new SteelHook(len))
        {
        }
    }

    /// <summary>
    /// A square leg of width w to one side, then a leg of |len| turned by angle: back along the bar
    /// for a negative len, onward for a positive one.
    /// </summary>
    class SteelEnd_2 : SteelEnd
    {
        public SteelEnd_2(double w, int len, int angle, bool side)
            : base(new SteelHook(side ? 90 : -90, (int)w, (side == len < 0) ? angle : -angle, Math.Abs(len)))
        {
        }
    }

    /// <summary>Shows and takes an end as its text.</summary>
    class SteelEndConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            return value is string ? SteelEnd.NewEnd((string)value) : base.ConvertFrom(context, culture, value);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            return destinationType == typeof(string) ? (value == null ? "" : value.ToString()) : base.ConvertTo(context, culture, value, destinationType);
        }
    }

    /// <summary>
    /// A rebar line: SL bars of one spec between two points, with their ends, their joints at the
    /// stock length, the bar number and the spec written beside it at the label position (a share
    /// of the length from the start).
    /// </summary>
    class SteelLine : Entity
    {
        SL_2JB_2ZJ jbzj;
        Point2d sp, ep;
        double textPos = 0.5;
        SteelEnd lEnd, rEnd;
        string num = "", bz = "";
        int yuanCai = 9000;
        int[] textH = { 200, 200, 100 };
        double lineWidth;
        int customLen1, customLen2;
        List<Joint> joints = new List<Joint>();

        public SteelLine()
        {
        }

        public SteelLine(SL_2JB_2ZJ spec, Point2d sp, Point2d ep, double textPos)
        {
            jbzj = spec;
            this.sp = sp;
            this.ep = ep;
            this.textPos = textPos;
        }

        [Browsable(false)]
        public Point2d StartPoint { get { return sp; } set { sp = value; } }

        [Browsable(false)]
        public Point2d EndPoint { get { return ep; } set { ep = value; } }

        [Browsable(false)]
        public Vector2d Vector { get { return ep - sp; } }

        [Browsable(false)]
        public double Length { get { return Vector.Length(); } }

        [Browsable(false)]
        public SL_2JB_2ZJ JBZJ { get { return jbzj; } set { jbzj = value; } }

        [Category("钢筋"), DisplayName("根数")]
        public int SL { get { return (int)jbzj.SL; } set { jbzj.SL = (uint)Math.Max(0, value); } }

        /// <summary>The spec as text, "4B14"; text without a grade letter is refused.</summary>
        [Category("钢筋"), DisplayName("钢筋"), EntityAttribute(Matching = true)]
        public string JBZJString
        {
            get { return jbzj.ToString(); }
            set
            {
                var s = new SL_2JB_2ZJ_JJ(value);
                if (s.ZJ1 > 0)
                    jbzj = s.SL_2JB_2ZJ;
            }
        }

        [Category("钢筋"), DisplayName("编号"), EntityAttribute(Matching = true)]
        public string NumString { get { return num; } set { num = (value ?? "").Trim(); } }

        [Category("钢筋"), DisplayName("说明"), EntityAttribute(Matching = true)]
        public string BZstring { get { return bz; } set { bz = value ?? ""; } }

        [Category("钢筋"), DisplayName("原材长度"), EntityAttribute(Matching = true)]
        public int YuanCai { get { return yuanCai; } set { yuanCai = Math.Abs(value); } }

        [Category("钢筋"), DisplayName("起端"), EntityAttribute(Matching = true)]
        public SteelEnd LEnd { get { return lEnd; } set { lEnd = value; } }

        [Category("钢筋"), DisplayName("终端"), EntityAttribute(Matching = true)]
        public SteelEnd REnd { get { return rEnd; } set { rEnd = value; } }

        [Category("钢筋文字"), DisplayName("编号字高"), EntityAttribute(Matching = true)]
        public int TextHeight1 { get { return textH[0]; } set { textH[0] = Math.Max(10, Math.Abs(value)); } }

        [Category("钢筋文字"), DisplayName("钢筋字高"), EntityAttribute(Matching = true)]
        public int TextHeight2 { get { return textH[1]; } set { textH[1] = Math.Max(10, Math.Abs(value)); } }

        [Category("钢筋文字"), DisplayName("长度字高"), EntityAttribute(Matching = true)]
        public int TextHeight3 { get { return textH[2]; } set { textH[2] = Math.Max(10, Math.Abs(value)); } }

        [Category("图形"), DisplayName("线宽"), EntityAttribute(Matching = true)]
        public double LineWidth { get { return lineWidth; } set { lineWidth = Math.Abs(value); } }

        /// <summary>The shortest and longest bar of a group whose lengths vary (0 when they do not).</summary>
        [Browsable(false)]
        public uint CustomLen_1 { get { return (uint)customLen1; } set { customLen1 = (int)value; } }

        [Browsable(false)]
        public uint CustomLen_2 { get { return (uint)customLen2; } set { customLen2 = (int)value; } }

        public void SetCustomLen(int len1, int len2)
        {
            customLen1 = len1;
            customLen2 = len2;
        }

        #region 接头
        [Browsable(false)]
        public int JeTouCount { get { return joints.Count; } }

        public Joint GetJeTou(int i)
        {
            return joints[i];
        }

        public void AddJoint(Joint j)
        {
            joints.Add(j);
        }

        /// <summary>Removes the joints from index i on.</summary>
        public void DelJointAll(int i)
        {
            if (i < joints.Count)
                joints.RemoveRange(i, joints.Count - i);
        }

        /// <summary>Drops the joints that fall at or past the bar's end.</summary>
        public void UpdateJoint()
        {
            double p = 0;
            for (int i = 0; i < joints.Count; i++)
            {
                p += joints[i].X;
                if (p >= Length)
                {
                    DelJointAll(i);
                    return;
                }
            }
        }

        /// <summary>Distances of the joints from the bar's start.</summary>
        IEnumerable<double> JointPositions()
        {
            double p = 0;
            foreach (var j in joints)
                yield return p += j.X;
        }

        /// <summary>
        /// Cuts the bar into stock lengths (YuanCai) joined by joints of type jt, the way the
        /// stock-length cutting tool does with one stock length: the overlap comes from the text
        /// with the diameter as 钢筋长; the welded and direct joints need one of 50 or more (else
        /// the bar stays uncut), the others take none. Each piece gives half the overlap at each
        /// joint, the first also its start end's length.
        /// </summary>
        public void JeTouJiShuan(JointType jt, string txt)
        {
            int zj = string.IsNullOrWhiteSpace(txt) ? 0 : (int)Grand.Exp.Eval(txt, false, "钢筋长", jbzj.ZJ1);
            if (jt == JointType.Danmian || jt == JointType.Shuangmian || jt == JointType.Zhijie)
            {
                if (zj < 50)
                    return;
            }
            else
                zj = 0;
            DelJointAll(0);
            double done = 0;
            for (int i = 0; done < Length; i++)
            {
                double v = yuanCai - zj / 2 - (i > 0 ? zj / 2 : 0);
                if (i == 0 && lEnd != null)
                    v -= lEnd.Length((int)jbzj.ZJ1);
                if (v <= 0)
                    break;
                AddJoint(new Joint(jt, zj, v));
                done += v;
            }
            UpdateJoint();
            Created();
        }
        #endregion

        /// <summary>
        /// Breaks the bar where p falls on it: this bar ends there and the returned one runs on,
        /// each keeping the joints of its part. Null when p is not between the ends.
        /// </summary>
        public SteelLine DaDuan(Point2d p)
        {
            var n = Vector.Normal();
            double t = n * (p - sp);
            if (t <= 0 || t >= Length)
                return null;
            var other = (SteelLine)Copy();
            var cut = sp + n * t;
            other.sp = cut;
            other.lEnd = null;
            ep = cut;
            rEnd = null;
            var pos = JointPositions().ToList();
            int k = pos.Count(x => x < t);
            other.joints = joints.Skip(k).Select(j => new Joint(j.Type, j.Len, j.X)).ToList();
            if (other.joints.Count > 0)
                other.joints[0].X = pos[k] - t;
            DelJointAll(k);
            Created();
            other.Created();
            return other;
        }

        /// <summary>Turns the bar round: ends, joints and lengths swap sides.</summary>
        public void FanXiang()
        {
            var len = Length;
            var pos = JointPositions().Select(x => len - x).Reverse().ToList();
            var p = sp;
            sp = ep;
            ep = p;
            var e = lEnd;
            lEnd = rEnd;
            rEnd = e;
            int c = customLen1;
            customLen1 = customLen2;
            customLen2 = c;
            var old = joints.AsEnumerable().Reverse().ToList();
            joints = new List<Joint>();
            for (int i = 0; i < old.Count; i++)
                joints.Add(new Joint(old[i].Type, old[i].Len, pos[i] - (i > 0 ? pos[i - 1] : 0)));
            Created();
        }

        /// <summary>
        /// A stirrup laid flat: one side from sp to ep, the ends closing it w wide to one side (the
        /// far side as the right end's second leg). Null when it has no length or width.
        /// </summary>
        public static SteelLine CreateStirrup(SL_2JB_2ZJ spec, Point2d sp, Point2d ep, double w)
        {
            int len = (int)Math.Round((ep - sp).Length());
            if (len <= 0 || w <= 0)
                return null;
            return new SteelLine(spec, sp, ep, 0.5) { LEnd = new SteelEnd_1((int)w, 90, true), REnd = new SteelEnd_2(w, -len, 90, true) };
        }

        public override void Draw(Geometry g)
        {
            var len = Length;
            if (len < 1e-6)
                return;
            var n = Vector / len;
            var n2 = n.Rotate90();
            if (Geometry.Reading(n) == 1)
                n2 *= -1;
            g.DrawLine(sp, ep, lineWidth, lineWidth);
            if (SteelEnd.isShowEnd)
            {
                if (lEnd != null)
                    lEnd.DrawWg(g, sp, n, n2, true, (int)lineWidth);
                if (rEnd != null)
                    rEnd.DrawWg(g, ep, n, n2, false, (int)lineWidth);
            }
            // A joint is a short stroke across the bar.
            foreach (var x in JointPositions())
            {
                var p = sp + n * x;
                g.DrawLine(p - n2 * textH[2], p + n2 * textH[2]);
            }
            var mp = sp + Vector * textPos;
            g.EditText(1);
            Geometry.DrawLineString(g, jbzj + bz, mp - n, mp + n, textH[1], true, lineWidth + textH[1] * 0.3, 0.7);
            g.EditText(0);
            Geometry.DrawLineString(g, num, mp - n, mp + n, textH[0], false, lineWidth + textH[0] * 0.3, 0.7);
        }

        /// <summary>
        /// Text edited in place: 0 the number, 1 the spec (and "@spacing" as its note), "L"/"R"
        /// with a leg index a leg of that end.
        /// </summary>
        public override bool ReceiveInput(string txt, object data)
        {
            if (data is int && (int)data == 0)
            {
                NumString = txt;
                return true;
            }
            if (data is int)
            {
                var s = new SL_2JB_2ZJ_JJ(txt);
                if (s.ZJ1 <= 0)
                    return false;
                jbzj = s.SL_2JB_2ZJ;
                if (s.JJ > 0)
                    bz = "@" + s.JJ;
                return true;
            }
            var tag = data as string;
            var end = tag != null && tag.Length == 2 ? (tag[0] == 'L' ? lEnd : rEnd) : null;
            return end != null && end.Hook.ReceiveInput(txt, tag[1]);
        }

        /// <summary>
        /// Grips at the ends (typed text there sets that end, as "90~150" or "S") and at each joint
        /// (moving it moves the joint along the bar).
        /// </summary>
        public override void GetGripPoints(List<Grip> grips)
        {
            Func<Entity, Grip, string, Point3d, bool> end = (e, g, txt, pt) =>
            {
                if ((int)g.Data == 0)
                    ((SteelLine)e).LEnd = SteelEnd.NewEnd(txt);
                else
                    ((SteelLine)e).REnd = SteelEnd.NewEnd(txt);
                return true;
            };
            grips.Add(new SteelLineEndGrip(sp.To3d(), 0) { SteelLine = this, InputString = end });
            grips.Add(new Grip(ep.To3d(), 1) { InputString = end });
            var n = Vector.Normal();
            int k = 2;
            foreach (var x in JointPositions())
                grips.Add(new Grip((sp + n * x).To3d(), k++));
        }

        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            int k = (int)g.Data;
            var v = offset.To2d();
            if (k == 0)
                sp += v;
            else if (k == 1)
                ep += v;
            else
            {
                double d = Vector.Normal() * v;
                joints[k - 2].X += d;
                if (k - 1 < joints.Count)
                    joints[k - 1].X -= d;
            }
        }

        public override void Transform(Matrax3d m)
        {
            sp = sp.Transform(m);
            ep = ep.Transform(m);
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteInt16(1);
            jbzj.Write(f);
            f.WritePoint2d(sp);
            f.WritePoint2d(ep);
            f.WriteDouble(textPos);
            foreach (var e in new[] { lEnd, rEnd })
            {
                f.WriteBool(e != null);
                if (e != null)
                    e.WriteFiele(f);
            }
            f.WriteString(num);
            f.WriteString(bz);
            f.WriteInt32(yuanCai);
            foreach (var h in textH)
                f.WriteInt32(h);
            f.WriteDouble(lineWidth);
            f.WriteInt32(customLen1);
            f.WriteInt32(customLen2);
            f.WriteInt32(joints.Count);
            foreach (var j in joints)
            {
                f.WriteInt32((int)j.Type);
                f.WriteInt32(j.Len);
                f.WriteDouble(j.X);
            }
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            f.ReadInt16();
            jbzj = SL_2JB_2ZJ.Read(f);
            sp = f.ReadPoint2d();
            ep = f.ReadPoint2d();
            textPos = f.ReadDouble();
            lEnd = f.ReadBool() ? SteelEnd.InFiele(f) : null;
            rEnd = f.ReadBool() ? SteelEnd.InFiele(f) : null;
            num = f.ReadString();
            bz = f.ReadString();
            yuanCai = f.ReadInt32();
            for (int i = 0; i < textH.Length; i++)
                textH[i] = f.ReadInt32();
            lineWidth = f.ReadDouble();
            customLen1 = f.ReadInt32();
            customLen2 = f.ReadInt32();
            joints = new List<Joint>();
            for (int i = f.ReadInt32(); i > 0; i--)
                joints.Add(new Joint((JointType)f.ReadInt32(), f.ReadInt32(), f.ReadDouble()));
        }
    }
}
