/*
 * Turns user-selected base-plate rebar segments into drawn SteelLine entities. __Create
 * initializes each selected FaBanLine (unit direction and whole-degree angle), buckets the
 * segments by their JB value, optionally removes the source lines, and passes each bucket to
 * Create. Create sorts a bucket with Comparer, and Union lets each segment mark its sorted
 * successor as joinable, recording overlap and spacing on it. Runs of successive joinable segments
 * are then gathered into FaBanLineSet groups. Each group draws one bar line for its whole run or,
 * when joints are needed, is split by Create_3 into two alternating halves drawn offset from each
 * other. The static fields hold settings shared by every call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;
using Grand;

namespace BasePlate
{
    /// <summary>
    /// 基础板钢筋线段
    /// </summary>
    partial class FaBanLine : DbLine
    {
        /// <summary>
        /// 计算结果，当前钢筋线段信息
        /// </summary>
        public JB_ZJ JB = null;
        /// <summary>
        /// 左端头
        /// </summary>
        public SteelEnd LEnd;
        /// <summary>
        /// 右端头
        /// </summary>
        public SteelEnd REnd;
        
        //以下全部预设置参数
        /// <summary>
        /// 接头类型
        /// </summary>
        internal static JointType Joint = JointType.Daje;
        /// <summary>
        /// 上次输入的接头信息
        /// </summary>
        internal static string JointText = "";
        /// <summary>
        /// 原材料长度
        /// </summary>
        internal static int YuanCai = 9000;
        /// <summary>
        /// 删除相吻合线段
        /// </summary>
        internal static bool DelWang = true;

        /// <summary>
        /// 钢筋线段方向单位矢量，实时
        /// </summary>
        internal Vector2d Vector;
        /// <summary>
        /// 钢筋线段角度（单位化为整数），实时
        /// </summary>
        internal int Angle;
        /// <summary>
        /// 首先将重复前部长度
        /// </summary>
        internal int m_SC;
        /// <summary>
        /// 结尾重复长度
        /// </summary>
        internal int m_EC;
        /// <summary>
        /// 重复部分的距底板距离
        /// </summary>
        internal int m_JJ;
        /// <summary>
        /// 当前线段是否要与后一线段合并
        /// </summary>
        internal bool m_Union;

        public FaBanLine() { }

        /// <summary>
        /// 重载改写，写入File
        /// </summary>
        public override void WriteFiele(Snow.SnowFile f)
        {
            // Fields are written in a fixed order: base data, JB, then a presence flag and data
            // for each end. ReadFiele reads them back in exactly this order, so both methods must
            // change together.
            base.WriteFiele(f);
            JB.Write(f);
            if (LEnd == null) f.WriteBool(false);
            else { f.WriteBool(true); LEnd.WriteFiele(f); }
            if (REnd == null) f.WriteBool(false);
            else { f.WriteBool(true); REnd.WriteFiele(f); }
        }

        /// <summary>
        /// 重载改写，从File读取
        /// </summary>
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            JB.Read(f);
            // An end is read only when its flag is true; otherwise LEnd or REnd keeps whatever
            // value it already had.
            bool isHave = f.ReadBool();
            if (isHave) LEnd = SteelEnd.InFiele(f);
            isHave = f.ReadBool();
            if (isHave) REnd = SteelEnd.InFiele(f);
        }
        /// <summary>
        /// 钢筋线段长度（单位化为整数）
        /// </summary>
        internal int Length
        {
            get
            {
                //这个可能有放大，或缩小；因为起点终点虽是保障的，但是具体值可能已经被放大或缩小了；
                //因此要使用通用的长度量
                Point3d t = this.StartPoint();
                Point3d c = this.EndPoint();
                // Distance is measured in the plane only, so Z is ignored, and the cast truncates:
                // a 2D distance of 999.7 gives 999.
                return (int)(t.To2d() - c.To2d()).Length();
            }
        }
        /// <summary>
        /// 倒序钢筋线段的起点和终点，以便后面的算法（必须逆时针的方向）
        /// </summary>
        internal void Swep()
        {
            // Points and ends are swapped together, so each end stays attached to its point. Angle
            // is not recomputed here, which is why Initial calls this before deriving Angle.
            Point3d t = this.StartPoint();
            this.StartPoint(this.EndPoint());
            this.EndPoint(t);
            //我们在确认钢筋端头的时候，判断的前提是逆时针的开始
            SteelEnd e = this.LEnd;
            this.LEnd = this.REnd;
            this.REnd = e;

            Vector = Vector.R();
        }
        /// <summary>
        /// 复制为新的钢筋线段，倒序钢筋线段的起点和终点，以便后面的算法（必须逆时针的方向）
        /// </summary>
        internal FaBanLine CopySwep()
        {
            // The copy swaps start and end and the two overlap lengths, and it receives REnd and
            // LEnd in swapped argument positions. m_Union is not copied, so the copy starts with
            // false.
            Point3d e = this.EndPoint();
            //!!!!LEnd,REnd与正方向一样。
            var r = new FaBanLine(e.To2d(), this.StartPoint().To2d(), this.Layer, this.JB,
                this.REnd, this.LEnd);
            r.Vector = Vector.R();
            // Angle is copied unchanged even though Vector is reversed.
            r.Angle = Angle;
            r.m_SC = m_EC;
            r.m_EC = m_SC;
            r.m_JJ = m_JJ;
            return r;
        }

        /// <summary>
        /// 初始化单位方向，角度，输入结果的时候使用
        /// </summary>
        internal void Initial()
        {
            // Vector is the unit direction from start to end. When Reading() of it is -1, the
            // segment is reversed via Swep, which also reverses Vector.
            Vector = (EndPoint().To2d() - StartPoint().To2d()).Normal();
            if (Vector.Reading() == -1) Swep();

            // Converts the radian angle to whole degrees. Rounding can give 360 (for example from
            // 359.6), which is folded to 0 so that such segments compare equal to those at 0.
            Angle = (int)Math.Round(Vector.Angle() * 180 / Math.PI);
            if (Angle == 360) Angle = 0;
        }

        /// <summary>
        /// 钢筋线段排序依据
        /// </summary>
        internal static int Comparer(FaBanLine a, FaBanLine b)
        {
            // Segments with different angles are ordered by angle alone; the rest of the
            // comparison treats a and b as parallel.
            if (a.Angle != b.Angle) return a.Angle.CompareTo(b.Angle);
            //2的投影方向
            double sp = a.Vector * (b.StartPoint() - a.StartPoint()).To2d();
            // sp, ep and len project b's start, b's end and a's own end onto a's direction,
            // measured from a's start. The interval [max(0,sp), min(ep,len)] is their shared
            // stretch along that direction.
            double ep = a.Vector * (b.EndPoint() - a.StartPoint()).To2d();
            double len = a.Vector * (a.EndPoint() - a.StartPoint()).To2d();
            double wsp = Math.Max(0, sp);
            double eep = Math.Min(ep, len);
            // Empty or single-point overlap orders along the direction: if b's start projects
            // ahead of a's start (mo > 0), the result is -1 and a comes first.
            if (eep <= wsp)
            {
                //如果无重合部分
                double mo = a.Vector * (b.StartPoint() - a.StartPoint()).To2d();
                return -mo.CompareTo(0);//大的靠前
            }
            else //有重合部分
            {
                // Overlapping segments are ordered across the direction by the component along
                // a.Vector.Rotate90(); a comes first when b lies on the positive side.
                double mo = a.Vector.Rotate90() * (b.StartPoint() - a.StartPoint()).To2d();
                return -mo.CompareTo(0);//大的靠前
            }
        }
        
        /// <summary>
        /// Tests whether j, the next segment in sorted order, can be joined to this one, and if so
        /// records on j how it sits relative to this segment. This segment's own fields are not
        /// changed.
        /// </summary>
        private void Union(FaBanLine j)
        {
            // Only segments with equal Angle, an equal JB by == and identical end types at both
            // ends qualify.
            if (j.Angle != Angle || j.JB != JB
                || !SteelEnd.Identical(j.LEnd, LEnd)
                || !SteelEnd.Identical(j.REnd, REnd)) return;
            //钢筋方向和长度相同
            Point3d ta = StartPoint();
            Point3d tb = EndPoint();
            double sp = this.Vector * (j.StartPoint() - ta).To2d();
            double ep = this.Vector * (j.EndPoint() - ta).To2d();
            double len = this.Vector * (tb - ta).To2d();
            double wsp = Math.Max(0, sp);
            double eep = Math.Min(ep, len);
            // This is the same overlap test as Comparer; segments that lie end to end or apart
            // along the direction are not joined.
            if (eep <= wsp) return;//无叠加端部长度

            // wsp is reused for j's perpendicular offset along Vector.Rotate90(); offsets under
            // 10, including negative ones, are rejected.
            wsp = Vector.Rotate90() * (j.StartPoint() - ta).To2d();
            if (wsp < 10d) return;//间距<10

            // Example: this runs from (0,0) to (1000,0) with Vector (1,0), and j runs 100 to 900
            // along it, offset 200 to the Rotate90 side. Then sp is 100, ep 900 and len 1000,
            // giving m_SC 100, m_EC 100 and m_JJ 200.
            j.m_SC = (int)Math.Round(sp);//首部重叠长度
            j.m_EC = (int)Math.Round(len - ep); //尾部重叠长度
            j.m_JJ = (int)Math.Round(wsp); //间距距离
            // FaBanLineSet.Add refuses any segment after the first whose m_Union is false.
            j.m_Union = true;//Pre可以连接Cur
        }

        /// <summary>
        /// 将钢筋按接头设置情况
        /// （1）分割绘制
        /// （2）分割并相吻合绘制
        /// </summary>
        internal static void Create(Editor t, List<FaBanLine> ls)
        {
            //在可以连接的钢筋线段之成一组
            ls.Sort(Comparer); //排序
            //为每个钢筋设定重复区域
            for (int i = 0; i < ls.Count - 1; i++)
                ls[i].Union(ls[i + 1]);

            // Walks the sorted list and gathers each run of segments that FaBanLineSet.Add accepts
            // in a row. i moves to the last accepted index so the outer loop resumes after the
            // run.
            List<FaBanLineSet> fbs = new List<FaBanLineSet>();
            for (int i = 0; i < ls.Count; i++)
            {
                var S = new FaBanLineSet();
                S.Add(ls[i]);
                for (int j = i + 1; j < ls.Count; j++)
                {
                    if (!S.Add(ls[j])) break;
                    i = j;
                }
                // A two-member set with unequal lengths is not kept as a pair. The second member
                // is dropped, Feat is reset, and i steps back so that member starts the next set:
                // with i=0 and j=1 accepted, i becomes 1, then 0, and the loop's increment
                // restarts at 1.
                if (S.Count == 2 && S.Feat == 2)
                {
                    S.RemoveAt(1);
                    S.Feat = 0;
                    i--;
                }
                fbs.Add(S);
            }            

            for (int i = 0; i < fbs.Count; i++)
                fbs[i].Create(t);
        }

        /// <summary>
        /// 开始钢筋线段绘制命令
        /// </summary>
        public static void __Create(Editor t)
        {
            // Only FaBanLine entities can be picked; any status other than OK ends the command
            // before anything is recorded.
            PromptEntitySResult esr = t.SelectEntityS("请选择底板线段",
                    u => u is FaBanLine);
            if (esr.Status != PromptStatus.OK) return;

            //首先把所有的钢筋线段都预处理
            var Lists = new List<FaBanLineList>();
            // Initializes a segment and puts it in the first bucket whose AddLine accepts it, or
            // in a new bucket otherwise.
            Action<FaBanLine> Fck = f =>
                {
                    f.Initial(); //钢筋初始化
                    bool isNew = true;
                    foreach (var l in Lists) //是否把他添加到某一个钢筋线段列当中
                        if (l.AddLine(f)) { isNew = false; break; }
                    if (isNew)
                    {
                        FaBanLineList l = new FaBanLineList();
                        l.AddLine(f);
                        Lists.Add(l);
                    }
                };

            // All removals and added bar lines happen between StartRecord and EndRecord.
            t.StartRecord();
            //删除那些完全是线段重合的底板钢筋，以便后续处理只显示一条钢筋
            List<Entity> need_del = new List<Entity>();
            foreach (var x in esr.Value)
            {
                Fck((FaBanLine)x);
                // Source lines are collected during processing and removed in one call afterwards,
                // while Lists still holds and uses the same segment objects.
                if (DelWang) need_del.Add(x);
            }
            if (DelWang)
                t.Remove(need_del); 

            //按列算法！！！
            foreach (var l in Lists)
                Create(t, l);

            t.EndRecord();
        }

        /// <summary>
        /// 绘制的时候，该钢筋线段需要绘制哪些种类的钢筋
        /// </summary>
        private class FaBanLineList : List<FaBanLine>
        {
            /// <summary>
            /// Set from the first segment added; later segments must have a JB equal to it by ==.
            /// </summary>
            private JB_ZJ JB = null;
            /// <summary>
            /// 向列中添加钢筋线段
            /// </summary>
            internal bool AddLine(FaBanLine f)
            {
                if (Count == 0 || JB == f.JB)
                {
                    JB = f.JB;
                    Add(f);
                    return true;
                }
                return false;
            }
        }
    }

    class FaBanLineSet
    {
        /// <summary>
        /// Members in acceptance order; Fist and Last are the first and last of them.
        /// </summary>
        List<FaBanLine> mFbs;
        /// <summary>
        /// 特征值，没有特征为0，均为1，只有两个特征为2
        /// </summary>
        internal int Feat;
        /// <summary>
        /// Explicit start and end points, set only by Create_3; when null, drawing uses SPoint and
        /// EPoint.
        /// </summary>
        Point2d[] mPots;

        /// <summary>
        /// 钢筋线段数量
        /// </summary>
        internal int Count { get { return mFbs.Count; } }
        internal FaBanLine Fist { get { return mFbs[0]; } }
        internal FaBanLine Last { get { return mFbs[mFbs.Count - 1]; } }

        public FaBanLineSet() { mFbs = new List<FaBanLine>(); }

        /// <summary>
        /// Returns false and leaves the set unchanged when f does not continue the pattern. Because
        /// m_SC, m_EC and m_JJ on f describe it relative to its sorted predecessor, segments must
        /// be offered in sorted order.
        /// </summary>
        internal bool Add(FaBanLine f)
        {
            if (Count == 0) { mFbs.Add(f); return true; }//添加第一个

            if (!f.m_Union) return false;//！！！可以添加重

            //只剩下了重合的问题
            if (Feat == 0)//如果没有特征，则由这一条确定特征
            {
                // The second member fixes the pattern: 1 when its length equals the first's, 2
                // otherwise.
                Feat = Last.Length == f.Length ? 1 : 2;
                mFbs.Add(f);
                return true;
            }

            //检测相同特征的钢筋
            if (Last.m_SC == f.m_SC && Last.m_EC == f.m_EC)
            {
                // Later members must repeat the previous member's overlap lengths. With Feat 2 the
                // spacing must also repeat, giving a steady taper; with Feat 1 the length must
                // also repeat.
                if (Feat == 2)
                {
                    if (Last.m_JJ == f.m_JJ)
                    {
                        mFbs.Add(f);
                        return true;
                    }
                }
                else//Feat == 1
                {
                    if (Last.Length == f.Length)
                    {
                        mFbs.Add(f);
                        return true;
                    }
                }
            }

            return false;
        }

        internal void RemoveAt(int i)
        {
            mFbs.RemoveAt(i);
        }

        Point2d SPoint
        {
            get
            {
                // With several members, the start is the midpoint of the first and last members'
                // starts: starts (0,0) and (0,800) give (0,400). EPoint does the same for ends.
                if (Count == 1) return Fist.StartPoint().To2d();

                Point3d fist = Fist.StartPoint();
                SegmentLine2d s = new SegmentLine2d(fist.To2d(),
                    Last.StartPoint().To2d());
                return s.MidPoint;
            }
        }

        Point2d EPoint
        {
            get
            {
                if (Count == 1) return Fist.EndPoint().To2d();

                Point3d fist = Fist.EndPoint();
                SegmentLine2d s = new SegmentLine2d(fist.To2d(),
                    Last.EndPoint().To2d());
                return s.MidPoint;
            }
        }

        internal void Create(Editor t)
        { Create(t, true); }

        private void Create(Editor t, bool fen)
        {
            // Equal-length runs and single segments draw via Create_1. Tapering runs whose first
            // and last lengths differ by under 50 also go there: 1000 and 960 differ by 40.
            if (Count == 0) return;
            if (Feat == 1 || Count == 1) { Create_1(t, fen); return; }
            if (Feat == 2)
            {
                int p = Math.Abs(Fist.Length - Last.Length);
                if (p < 50) { Create_1(t, fen); return; }
                Create_2(t, fen);
            }
        }

        /// <summary>
        /// Builds one bar line from sp to ep standing for sl segments, taking type, ZJ and end
        /// types from the first member. The layer gets a fixed prefix, while NumString keeps the
        /// bare layer name.
        /// </summary>
        private SteelLine AddE(int sl, Point2d sp, Point2d ep)
        {
            SteelLine e = new SteelLine(new SL_2JB_2ZJ(sl,
                (JB)Fist.JB.JB, (float)Fist.JB.ZJ, 0, 0), sp, ep, 0.5);
            e.LEnd = Fist.LEnd;
            e.REnd = Fist.REnd;
            // 图层与编号分开！！！
            e.BZstring = "";
            e.NumString = Fist.Layer;
            e.Layer = "钢筋文字"+ Fist.Layer;

            e.YuanCai = FaBanLine.YuanCai; //原材料长度
            return e;
        }

        private void Create_1(Editor t, bool fen)
        {
            // End lengths are set from the first member's ZJ, cast to int, before the bar line is
            // built.
            if (Fist.LEnd != null) Fist.LEnd.Length((int)Fist.JB.ZJ);
            if (Fist.REnd != null) Fist.REnd.Length((int)Fist.JB.ZJ);

            SteelLine l = AddE(Count, mPots==null ? SPoint : mPots[0],
                mPots == null ? EPoint : mPots[1]);
            // The line is drawn whole when no joint results, there is one segment, both end types
            // are identical, or fen is false. Otherwise the set is split by Create_3 with the even
            // layout.
            l.JeTouJiShuan(FaBanLine.Joint, FaBanLine.JointText);
            if (l.JeTouCount == 0 || Count == 1
                || SteelEnd.Identical(Fist.LEnd, Fist.REnd)||!fen) t.AddEntity(l, false);
            else Create_3(t, false); //分割
        }

        private void Create_2(Editor t, bool fen)
        {
            SteelLine l = AddE(Count, mPots == null ? SPoint : mPots[0],
                mPots == null ? EPoint : mPots[1]);
            // A tapering run records its first and last lengths on the bar line.
            l.CustomLen_1 = (uint)Fist.Length;
            l.CustomLen_2 = (uint)Last.Length;
            l.JeTouJiShuan(FaBanLine.Joint, FaBanLine.JointText);
            // This is the same whole-or-split decision as Create_1 without the single-segment
            // case; splitting here uses the slanted layout (isS true).
            if (l.JeTouCount == 0
                || SteelEnd.Identical(Fist.LEnd, Fist.REnd)||!fen) t.AddEntity(l, false);
            else Create_3(t, true); //分割
        }

        /// <summary>
        /// Members 0, 2, 4… keep their direction in ao, and reversed copies of members 1, 3, 5… go
        /// into bo. Each half is then drawn as one bar line with fen false, so no further split
        /// occurs.
        /// </summary>
        private void Create_3(Editor t, bool isS)
        {
            //对齐与错开
            bool isAlign = true; //对齐
            FaBanLineSet ao = new FaBanLineSet();
            FaBanLineSet bo = new FaBanLineSet();

            for (int i = 0; i < Count; ++i)
            {
                // m_JJ is doubled on the members themselves before copying, matching the spacing
                // between every second member; these objects keep the doubled value afterwards.
                mFbs[i].m_JJ *= 2;
                if (isAlign) ao.mFbs.Add(mFbs[i]);
                else bo.mFbs.Add(mFbs[i].CopySwep());
                isAlign = !isAlign;
            }
            // Example: 5 members 200 apart give m_JJ 400, suo 1600, 1600/3 = 533, d = 266 and forw
            // 266. At 300 apart, d is 400, capped to 300.
            int suo = (Count - 1)  * Last.m_JJ;
            int d = suo / 3 / 2; //d = 1/3的宽度
            int forw = Math.Min(d, 300);//错位宽度
            // fw is that offset across the bar direction; ao is shifted by -fw and bo by +fw.
            Vector2d fw = Fist.Vector.Rotate90() * (double)forw;

            Point2d SP = SPoint;
            Point2d EP = EPoint;
            if (isS)
            {
                // With three members, ao (members 0 and 2) is drawn along the longer of the two,
                // and bo keeps the middle member's own points because its mPots stays null.
                if (Count == 3)
                {
                    if (mFbs[0].Length > mFbs[2].Length)
                        ao.mPots = new Point2d[] { mFbs[0].StartPoint().To2d(),
                            mFbs[0].EndPoint().To2d() };
                    else
                        ao.mPots = new Point2d[] { mFbs[2].StartPoint().To2d(),
                            mFbs[2].EndPoint().To2d() };
                }
                else //没有，用切分法
                {
                    //起点方向线
                    Line2d hu = new Line2d(Fist.StartPoint().To2d(),
                        Last.StartPoint().To2d());
                    //终点点方向线
                    Line2d ji = new Line2d(Fist.EndPoint().To2d(),
                        Last.EndPoint().To2d());

                    //钢筋方向直线
                    Line2d slf = new Line2d(Fist.Vector, SP - fw);
                    // Otherwise, lines parallel to the bars through SP-fw and SP+fw are cut
                    // against the lines joining the first and last members' starts and ends. bo's
                    // points are listed end first to match its reversed members.
                    Line2d slb = new Line2d(Fist.Vector, SP + fw);

                    //钢筋方向直线与斜切线求交
                    ao.mPots = new Point2d[] { hu.IntersectPoint(slf), ji.IntersectPoint(slf) };
                    bo.mPots = new Point2d[] { ji.IntersectPoint(slb), hu.IntersectPoint(slb) };
                    
                }
            }
            else
            {
                //均化分配
                ao.mPots = new Point2d[] { SP - fw, EP - fw };
                // In the even layout, both halves span SP to EP shifted by -fw and +fw, with bo
                // running the opposite way.
                bo.mPots = new Point2d[] { EP + fw, SP + fw };
            }

            // Both halves inherit the pattern, so Create chooses Create_1 or Create_2 for each as
            // it would for the whole set.
            ao.Feat = bo.Feat = Feat;
            ao.Create(t, false);
            bo.Create(t, false);
        }
    }
}
