/*
 * Builds, draws, edits, saves and schedules a rebar detail made of three circles inside a
 * six-sided outline. Dimensions, bar specs and the layout mode live in the entity's fields. Every
 * change rebuilds an M_Data instance, which derives from those fields the circle centres, the
 * outline corners and four sets of bar segments, all in local coordinates. Draw shifts that
 * geometry to the insertion point, tags editable texts with the numbers ReceiveInput switches on,
 * and mirrors two of the bar sets about x = 0. WriteSheet turns the same segments into schedule
 * rows, and WriteFiele and ReadFiele must keep one field order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Linq;
using System.Drawing;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// Geometry is local, with the outer bottom edge at y = 0 and the figure symmetric about x = 0,
    /// so Point is the only placement state.
    /// </summary>
    class Equilateral_B : Entity
    {
        #region 字段
        /// <summary>
        /// Insertion point, and the only field Transform changes.
        /// </summary>
        Point2d Point;

        String mName;

        /// <summary>
        /// Five lengths. [0] is the height of the two lower centres above the outer bottom edge and
        /// the offset of each side from the centres. [1] is the rise from the lower centres to the
        /// upper one. [2] is the corner-cut offset, [3] the spacing of the lower centres, and [4]
        /// the inset of the bars from the outline (BF).
        /// </summary>
        UInt16[] mLength;

        /// <summary>
        /// SL caps how many bars BuJing places and JJ is their spacing; both are capped in
        /// ReceiveInput.
        /// </summary>
        SL_JB_ZJ_JJ mJb;

        //辅筋
        JB_ZJ_JJ? FBJ;

        /// <summary>
        /// Count of identical members, written to the schedule as JSL and into the row name.
        /// </summary>
        UInt16 mSL;

        /// <summary>
        /// Backs mCore and is read by M_Data when choosing the BuJing layout.
        /// </summary>
        private bool isCore;

        /// <summary>
        /// A null hook is written as flag 0 and gives count 0 and empty lengths in the schedule.
        /// </summary>
        SteelEnd mLend;

        /// <summary>
        /// Derived geometry, which goes stale unless rebuilt after mLength, mJb, FBJ or isCore
        /// changes.
        /// </summary>
        M_Data mData;

        //布筋方式
        public enum 布置方式
        {
            从边往内,
            从桩心往两边,
        }
        #endregion

        #region 属性
        [DisplayName("布筋方式")]
        [Category("设置")]
        public 布置方式 mCore
        {
            get { return isCore ? 布置方式.从桩心往两边 : 布置方式.从边往内; }
            set
            {
                isCore = value == 布置方式.从桩心往两边;
                // Rebuild needed because BuJing reads isCore; otherwise the old bar positions
                // would remain.
                mData = new M_Data(mLength, this);
            }
        }

        [DisplayName("弯钩")]
        [Editor(typeof(WanGouEditor), typeof(UITypeEditor))]
        [Category("设置"), Entity(Matching = true)]
        public SteelEnd Lend
        {
            get { return mLend; }
            set { mLend = SteelEnd.Copy(value); }
        }

        /// <summary>
        /// Edited as input 4 and shown in Draw beside the spacing label; ReceiveInput caps it at
        /// 100.
        /// </summary>
        [Browsable(false)]
        UInt16 BF
        {
            get { return mLength[4]; }
            set { mLength[4] = value; }
        }

        #endregion

        /// <summary>
        /// mData is built last because M_Data reads mJb, FBJ and isCore from this instance.
        /// </summary>
        public Equilateral_B()
        {
            // 设置初始值
            mName = "钢筋详图";
            mLength = new UInt16[5] { 500, 1800, 450, 1500, 50 };

            mJb = (SL_JB_ZJ_JJ)"E10@200";

            FBJ = (JB_ZJ_JJ)"10@200";

            mSL = 1;


            mLend = new SteelEnd_1(180, 90, true);

            mData = new M_Data(mLength, this);
        }

        #region 绘图
        /// <summary>
        /// With du set, each segment is also drawn mirrored across x = 0, which is how Jins_2 and
        /// Jins_4 cover both slanted sides.
        /// </summary>
        void DrawLines(Geometry g, SegmentLine2d[] ls, bool du = false)
        {
            if (ls == null) return;
            for (int i = 0; i < ls.Length; i++)
            {
                var st = ls[i].StartPoint;
                var en = ls[i].EndPoint;
                g.DrawLine(st, en, 10, 10);
                if (du) g.DrawLine(new Point2d(-st.X, st.Y), new Point2d(-en.X, en.Y), 10, 10);//画对桩
            }
        }

        public override void Draw(Geometry g)
        {
            // Moves local geometry to Point; the PopMatrix at the end must pair with this push.
            g.PushMatrix();
            g.Translated(this.Point.To3d());

            // Points_2 holds the six vertices in order: bottom side, right corner cut, right side,
            // top cut, left side, left cut; the polyline is closed.
            g.DrawPolyline(mData.Points_2, true);
            // Circle radius is a quarter of the top cut's width (Points_2[3].X minus
            // Points_2[4].X).
            var d = (mData.Points_2[3].X - mData.Points_2[4].X) / 4;
            g.DrawCircle(mData.Points_1[0].To3d(), d);
            g.DrawCircle(mData.Points_1[1].To3d(), d);
            g.DrawCircle(mData.Points_1[2].To3d(), d);

            // Each EditText number matches a ReceiveInput case. Numbers 0 to 3 are these
            // dimensions: bottom edge to lower centres, lower to upper centre, upper centre to top
            // edge, and lower centre spacing. 4 is BF, 5 mSL, 6 the name, 7 the main bar and 8 the
            // auxiliary bar. The angle 1.57079632679 makes the first three dimensions vertical.
            g.EditText(0);
            Geometry.DrawRotatedDim(g, "", new Point2d(mData.Points_2[2].X, mData.Points_2[1].Y), new Point2d(mData.Points_2[2].X, mData.Points_1[1].Y), new Point2d(mData.Points_2[2].X + 600, mData.Points_2[1].Y), "", 1.57079632679);
            g.EditText(1);
            Geometry.DrawRotatedDim(g, "", new Point2d(mData.Points_2[2].X, mData.Points_1[1].Y), new Point2d(mData.Points_2[2].X, mData.Points_1[2].Y), new Point2d(mData.Points_2[2].X + 600, mData.Points_2[1].Y), "", 1.57079632679);
            g.EditText(2);
            Geometry.DrawRotatedDim(g, "", new Point2d(mData.Points_2[2].X, mData.Points_1[2].Y), new Point2d(mData.Points_2[2].X, mData.Points_2[3].Y), new Point2d(mData.Points_2[2].X + 600, mData.Points_2[1].Y), "", 1.57079632679);
            g.EditText(3);
            Geometry.DrawRotatedDim(g, "", new Point2d(mData.Points_1[0].X, mData.Points_2[0].Y), new Point2d(mData.Points_1[1].X, mData.Points_2[0].Y), new Point2d(mData.Points_1[0].X, mData.Points_2[0].Y - 400), "", 0);

            // Main bars in red: Jins_1 drawn once, Jins_2 drawn with its mirror.
            g.SetColor(Color.Red);
            DrawLines(g, mData.Jins_1, false);
            DrawLines(g, mData.Jins_2, true);


            // Auxiliary bars: Jins_3 once, Jins_4 with its mirror; either may be null, and
            // DrawLines then skips it.
            g.SetColor(Color.Fuchsia);
            DrawLines(g, mData.Jins_3, false);
            DrawLines(g, mData.Jins_4, true);
            g.SetColor(this.Color);

            string s;

            g.SetColor(this.Color);

            g.EditText(6);
            g.DrawString(mName, new Point3d(0, -800, 0), 300, 0, 0.7, 1);

            g.DrawString("主筋", new Point3d(-800, -1100, 0), 200, 0, 0.7, 2);
            g.EditText(7);
            g.DrawString(mJb.ToString(), new Point3d(-800, -1100, 0), 200, 0, 0.7, 0);

            g.DrawString("间距", new Point3d(800, -1100, 0), 200, 0, 0.7, 2);
            g.EditText(4);
            g.DrawString(BF.ToString(), new Point3d(800, -1100, 0), 200, 0, 0.7, 0);

            g.DrawString("辅筋", new Point3d(-800, -1400, 0), 200, 0, 0.7, 2);
            s = FBJ == null ? "无" : FBJ.Value.ToString();
            g.EditText(8);
            g.DrawString(s, new Point3d(-800, -1400, 0), 200, 0, 0.7, 0);

            g.DrawString("数量", new Point3d(800, -1400, 0), 200, 0, 0.7, 2);
            g.EditText(5);
            g.DrawString(mSL.ToString(), new Point3d(800, -1400, 0), 200, 0, 0.7, 0);

            g.PopMatrix();
        }
        #endregion

        #region 交互
        /// <summary>
        /// data is the EditText number. Returning false rejects the input and leaves state
        /// unchanged; every other path, including an unknown number, rebuilds mData and returns
        /// true.
        /// </summary>
        public override bool ReceiveInput(string txt, object data)
        {
            int n = (int)data;

            if (n < 6)
            {
                // Numeric entries use the absolute value, and dimensions 0 to 3 must lie in
                // 100..9000.
                int k = (int)Math.Abs(Text.Val(txt));
                if (n < 4)
                {
                    if (k < 100 || k > 9000) return false;
                }
                // The inset has no lower bound, but the cap of 100 together with the 100 minimum
                // for mLength[0] and mLength[2] keeps the inset offsets in M_Data non-negative for
                // values entered here.
                if (n == 4) if (k > 100) k = 100;
                if (n == 5) mSL = (ushort)k;
                else mLength[n] = (ushort)k;
            }
            else if (n == 6)
            {
                txt = txt.Trim();
                if (txt == "") return false;
                mName = txt;
            }
            else if (n == 7)
            {
                // Zero count or spacing is rejected; the count is then capped at 20 and the
                // spacing at 250.
                var w = SL_JB_ZJ_JJ.Create(ref txt, "");
                if (w == null) return false;
                if (w.Value.SL == 0 || w.Value.JJ == 0) return false;
                var v = w.Value;

                if (v.SL > 20) v.SL = 20;
                if (v.JJ > 250) v.JJ = 250;

                mJb = v;
            }
            else if (n == 8)
            {
                // Text that Extract cannot parse clears FBJ, which leaves Jins_3 and Jins_4 null
                // after the rebuild; spacing is capped at 350.
                var q = JB_ZJ_JJ.Extract(ref txt, false);
                if (q == null) FBJ = null;
                else
                {
                    var v = q.Value;
                    if (v.JJ > 350) v.JJ = 350;
                    FBJ = v;
                }
            }
            mData = new M_Data(mLength, this);
            return true;
        }
        #endregion

        #region 变换机构

        public override void Transform(Matrax3d m)
        {
            // Only Point changes and Draw only translates, so rotation or scale in m does not
            // reshape the drawing.
            Point = Point.Transform(m);
        }

        #endregion

        #region 文件

        public override void WriteFiele(SnowFile f)
        {

            base.WriteFiele(f);

            // Version byte: ReadFiele treats 0 as a record without the hook block, so the order of
            // every write here must match ReadFiele.
            f.WriteByte(1);
            //几何参数
            f.WritePoint2d(Point);



            //属性参数
            f.WriteText(mName);

            for (int i = 0; i < 5; i++)
            {
                f.WriteUInt16(mLength[i]);
            }


            //钢筋
            mJb.Write(f);

            f.WriteUInt16(mSL);

            f.WriteBool(isCore);

            // Flag bytes precede the optional auxiliary bar and hook so the reader knows whether a
            // block follows.
            if (FBJ == null)
            {
                f.WriteByte(0);
            }
            else
            {
                f.WriteByte(1);
                FBJ.Value.Write(f);
            }
            if (mLend == null) { f.WriteByte(0); return; }
            else
            {
                f.WriteByte(1);
                mLend.WriteFiele(f);
            }
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);

            // v is the version byte, checked below for the hook block.
            int v = f.ReadByte();
            //几何参数
            Point = f.ReadPoint2d();
            //属性参数
            mName = f.ReadText();
            // Fills the five-entry array allocated by the constructor.
            for (int i = 0; i < 5; i++)
            {
                mLength[i] = f.ReadUInt16();
            }

            mJb = SL_JB_ZJ_JJ.Read(f);

            mSL = f.ReadUInt16();
            isCore = f.ReadBool();

            int vv = f.ReadByte();
            if (vv != 0)
                FBJ = JB_ZJ_JJ.Read(f);
            else
                FBJ = null;

            if (v > 0)
            {
                vv = f.ReadByte();
                mLend = vv != 0 ? SteelEnd.InFiele(f) : null;
            }
            else
            {
                // A version 0 record has no hook, so one is built from the main bar: ZJ 10 gives
                // SteelEnd_1(100, 90, true).
                mLend = new SteelEnd_1(10 * (int)mJb.ZJ, 90, true);
            }

            // Rebuilt only after every field has been read.
            mData = new M_Data(mLength, this);
        }
        #endregion

        #region 出表
        /// <summary>
        /// Emits one row per horizontal bar (SL 1), one per slanted bar (SL 2, for the mirrored
        /// pair) and one summary row for all auxiliary bars. Main rows all share the same hooks.
        /// </summary>
        public List<object> WriteSheet()
        {
            BookOutputF mOutF = new BookOutputF();

            // With mSL above 1, a suffix containing the count is appended to the name.
            mOutF.Name = mName + (mSL > 1 ? "（B型号" + mSL + "类似）" : "");

            int n1 = mLend == null ? 0 : mLend.GetNumber();

            var s1 = mLend == null ? "" : mLend.GetLens(false);

            var s2 = mLend == null ? "" : mLend.GetLens(true);


            if (mData.Jins_1 != null)
                for (int i = 0; i < mData.Jins_1.Length; i++)
                {
                    mOutF.Start();

                    //弯钩
                    mOutF.SetLwg(n1, s1);

                    mOutF.SetRwg(n1, s2);


                    // Length is the X span rounded to the nearest 10: a span of 1234.6 gives
                    // Round(123.46) = 123, so 1230.
                    mOutF.AddLength((int)Math.Round((mData.Jins_1[i].EndPoint.X - mData.Jins_1[i].StartPoint.X) / 10) * 10);//长度

                    mOutF.SetJBZJ((int)mJb.JB, mJb.ZJ);

                    mOutF.SL = 1;

                    mOutF.JSL = mSL;

                    // Remarks number the bars A1, A2 and so on, followed by the spacing.
                    mOutF.BeiZhu = "A" + (i + 1) + " " + mJb.JJ;

                    mOutF.End();
                }

            if (mData.Jins_2 != null)
                for (int i = 0; i < mData.Jins_2.Length; i++)
                {
                    mOutF.Start();

                    //弯钩
                    mOutF.SetLwg(n1, s1);

                    mOutF.SetRwg(n1, s2);

                    // Slanted bars use the full segment length.
                    mOutF.AddLength((int)Math.Round((mData.Jins_2[i].EndPoint - mData.Jins_2[i].StartPoint).Length() / 10) * 10);//长度

                    mOutF.SetJBZJ((int)mJb.JB, mJb.ZJ);

                    mOutF.SL = 2;

                    mOutF.JSL = mSL;

                    mOutF.BeiZhu = "B" + (i + 1) + " " + mJb.JJ;

                    mOutF.End();
                }
            // Jins_3 exists only when FBJ has a value, so FBJ.Value is set here; every vertical
            // bar has the same length, so the first one is measured.
            if (mData.Jins_3 != null && mData.Jins_4 != null)
            {
                mOutF.Start();

                mOutF.AddLength((int)Math.Round((mData.Jins_3[0].EndPoint.Y - mData.Jins_3[0].StartPoint.Y) / 10) * 10);//长度

                mOutF.SetJBZJ((int)FBJ.Value.JB, FBJ.Value.ZJ);

                // Slanted auxiliary bars count twice for their mirror.
                mOutF.SL = mData.Jins_3.Length + mData.Jins_4.Length * 2;

                mOutF.JSL = (int)mSL;

                mOutF.BeiZhu = "辅筋 " + FBJ.Value.JJ;

                mOutF.End();
            }

            return mOutF.ToList();
        }
        #endregion

        #region 内部程序

        /// <summary>
        /// Everything is computed in the constructor. Jins_1 to Jins_4 stay null when it returns
        /// early (no bars, no auxiliary spec, fewer than two bars, or no crossing), so callers
        /// check them.
        /// </summary>
        class M_Data
        {
            public Point2d[] Points_1;
            public Point2d[] Points_2;

            public SegmentLine2d[] Jins_1;
            public SegmentLine2d[] Jins_2;
            public SegmentLine2d[] Jins_3;
            public SegmentLine2d[] Jins_4;

            public M_Data(UInt16[] mLength, Equilateral_B e)
            {
                Points_1 = new Point2d[3];
                Points_2 = new Point2d[6];
                var SL = (int)e.mJb.SL;
                var mJJ = (int)e.mJb.JJ;
                // Lower centres sit at (±mLength[3]/2, mLength[0]) and the upper one at (0,
                // mLength[0] + mLength[1]).
                var _45Sin = mLength[3] * 0.5;
                Points_1[0] = new Point2d(-_45Sin, mLength[0]);
                Points_1[1] = new Point2d(+_45Sin, mLength[0]);

                Points_1[2] = new Point2d(0, Points_1[0].Y + mLength[1]);

                // Centroid of the three centres, since the lower pair shares one y; the corner-cut
                // directions point away from it.
                var MidBottomPoint = new Point2d(0, Points_1[0].Y + mLength[1] / 3.0);
                //到正三角形
                var n = new Vector2d[3];
                // Side directions: bottom, right (from upper centre toward lower right), and left,
                // which mirrors the right.
                n[0] = new Vector2d(1, 0);
                n[1] = (Points_1[1] - Points_1[2]).Normal();
                n[2] = new Vector2d(-n[1].X, n[1].Y);

                //对正三角形
                var QianLiLen = mLength[0];
                // d1 points straight down, so Points_2[0].Y = mLength[0] - mLength[0] = 0. d2 is
                // derived from the right side and d3 mirrors it.
                var d1 = new Vector2d(0, -1);
                var d2 = n[1].Rotate90();
                var d3 = new Vector2d(-d2.X, d2.Y);


                Points_2 = new Point2d[]
                {
                    Points_1[0]+d1*QianLiLen,
                    Points_1[1]+d1*QianLiLen,

                    Points_1[1]+d2*QianLiLen,
                    Points_1[2]+d2*QianLiLen,

                    Points_1[2]+d3*QianLiLen,
                    Points_1[0]+d3*QianLiLen,
                };

                //对正三角形
                QianLiLen = (UInt16)(mLength[0] - mLength[4]);
                // Inner outline, built the same way with the offset reduced by mLength[4]; its
                // bottom edge lies at y = mLength[4].
                var newDP = new Point2d[]
                {
                    Points_1[0]+d1*QianLiLen,
                    Points_1[1]+d1*QianLiLen,

                    Points_1[1]+d2*QianLiLen,
                    Points_1[2]+d2*QianLiLen,

                    Points_1[2]+d3*QianLiLen,
                    Points_1[0]+d3*QianLiLen,
                };


                //上下
                var nShang = new Vector2d[]
                {
                    (Points_1[0]-MidBottomPoint).Normal(),
                    (Points_1[1]-MidBottomPoint).Normal(),
                    new Vector2d(0,1)
                };

                // Corner-cut anchors: each centre moved mLength[2] away from the centroid, the top
                // one straight up.
                QianLiLen = mLength[2];

                var topDP = new Point2d[]
                {
                    Points_1[0]+nShang[0]*QianLiLen,
                    Points_1[1]+nShang[1]*QianLiLen,
                    Points_1[2]+nShang[2]*QianLiLen,
                };

                // Inner corner-cut anchors, inset by mLength[4].
                QianLiLen = (UInt16)(mLength[2] - mLength[4]);

                var newTopDP = new Point2d[]
                {
                    Points_1[0]+nShang[0]*QianLiLen,
                    Points_1[1]+nShang[1]*QianLiLen,
                    Points_1[2]+nShang[2]*QianLiLen,
                };

                //垂线
                var diArr = new Vector2d[]
                {
                    nShang[0].Rotate90(),
                    nShang[1].Rotate90(),
                    nShang[2].Rotate90(),
                };

                // NextDir maps each side point to the corner cut that ends it: points 5 and 0 use
                // cut 0, points 1 and 2 cut 1, points 3 and 4 cut 2.
                var NextDir = new int[] { 0, 1, 1, 2, 2, 0 };

                for (int i = 0; i < 6; i++)
                {
                    var index = i / 2;//0:边一，1：边二，2:边三
                    // Slides each provisional side point along its side, n[i/2], to where the side
                    // meets its cut line, for the outer and inner outlines alike.
                    Points_2[i] = new Line2d(n[index], Points_2[i]).IntersectPoint(new Line2d(diArr[NextDir[i]], topDP[NextDir[i]]));

                    newDP[i] = new Line2d(n[index], newDP[i]).IntersectPoint(new Line2d(diArr[NextDir[i]], newTopDP[NextDir[i]]));
                }

                // Js holds bar positions. For Jins_1 they are Y values, with newDP[0].Y =
                // mLength[4] as the first edge position; the same values are reused as offsets for
                // Jins_2.
                var Js = BuJing(mLength, SL, mJJ, newDP[0].Y, e.isCore);
                if (Js.Count == 0)
                    return;
                var bj = 0.0;
                Jins_1 = new SegmentLine2d[Js.Count];
                // Y where the inner right side meets the inner lower-right cut. Bars at or below
                // it end on the lower corner cuts; bars above it end on the inner sides.
                var xy = newDP[2].Y;
                for (int i = 0; i < Js.Count; i++)
                {
                    bj = Js[i];
                    var DP1 = new Point2d(newDP[0].X, bj);
                    var DP2 = new Point2d(newDP[1].X, bj);

                    if (bj <= xy)
                    {
                        DP1 = new Line2d(n[0], DP1).IntersectPoint(new Line2d(diArr[0], newTopDP[0]));
                        DP2 = new Line2d(n[0], DP2).IntersectPoint(new Line2d(diArr[1], newTopDP[1]));
                    }
                    else
                    {
                        DP1 = new Line2d(n[0], DP1).IntersectPoint(new Line2d(n[2], newDP[5]));
                        DP2 = new Line2d(n[0], DP2).IntersectPoint(new Line2d(n[1], newDP[2]));
                    }

                    Jins_1[i] = new SegmentLine2d(DP1, DP2);
                }
                // d1xy and d2xy play the role of xy for slanted bars. At or below them an end is
                // cut by the lower-right or top corner line; beyond them it is cut by the inner
                // bottom edge or the inner left side.
                var GN1 = d2.R();
                var d1xy = GN1 * (newDP[1] - Points_2[2]);
                var d2xy = GN1 * (newDP[4] - Points_2[3]);

                var ShuDian0 = diArr[1];
                var PingDian0 = n[0];

                var ShuDian1 = diArr[2];
                var PingDian1 = n[2];

                var JuliDingDian = newDP[2];

                Jins_2 = new SegmentLine2d[Js.Count];

                bj = 0;
                for (int i = 0; i < Js.Count; i++)
                {
                    bj = Js[i];

                    // Each slanted bar lies on the line in the right-side direction through
                    // Points_2[2] + GN1 * Js[i].
                    JuliDingDian = Points_2[2] + GN1 * bj;


                    var DP2_1 = bj <= d1xy ? new Line2d(n[1], JuliDingDian).IntersectPoint(new Line2d(ShuDian0, newTopDP[1]))
                        : new Line2d(n[1], JuliDingDian).IntersectPoint(new Line2d(PingDian0, newDP[1]));

                    var DP2_2 = bj <= d2xy ? new Line2d(n[1], JuliDingDian).IntersectPoint(new Line2d(ShuDian1, newTopDP[2]))
                         : new Line2d(n[1], JuliDingDian).IntersectPoint(new Line2d(PingDian1, newDP[4]));

                    Jins_2[i] = new SegmentLine2d(DP2_1, DP2_2);
                }

                if (!e.FBJ.HasValue)
                    return;

                // Jins_1 and Jins_2 both have Js.Count entries, so this continues only with at
                // least two bars.
                if ((Jins_1 == null || (Jins_1.Length < 2 && Jins_2 == null || Jins_2.Length < 2)))
                    return;

                //中间筋
                var CrossPoints = Jins_1.Last().IntersectPoint(Jins_2.Last());

                // CrossPoints is where the topmost horizontal bar meets the last slanted bar; with
                // no crossing there are no auxiliary bars.
                if (CrossPoints == null) return;

                var fJJ = (int)e.FBJ.Value.JJ;

                // Width is twice the crossing's X, and the interval count rounds up only when the
                // remainder exceeds 0.3 of a spacing. Width 1000 at spacing 300 gives 3.33, so 4
                // intervals and 5 bars; width 960 gives 3.2, so 3 intervals.
                var rbw1 = CrossPoints[0].X * 2; var n1 = (rbw1 / fJJ); var m1 = Math.Truncate(n1); n1 -= m1; if (n1 > 0.3) m1++;
                var jsl = (int)m1;

                if (jsl < 0) return;

                // Vertical bars are centred on the first horizontal bar's midpoint and run 25 past
                // the first and last horizontal bars.
                var bjx = Jins_1[0].MidPoint.X;
                var bjy1 = Jins_1[0].StartPoint.Y - 25;
                var bjy2 = Jins_1.Last().StartPoint.Y + 25;

                // With spacing 300, 4 intervals start at mid - 600 (bars -600..600); 3 intervals
                // start at mid - 150 - 300 = mid - 450.
                if (jsl % 2 > 0)
                    bjx -= fJJ * 0.5;

                bjx -= fJJ * (jsl / 2);

                Jins_3 = new SegmentLine2d[jsl + 1];
                Jins_3[0] = new SegmentLine2d(new Point2d(bjx, bjy1), new Point2d(bjx, bjy2));
                for (int i = 0; i < jsl; i++)
                {
                    bjx += fJJ;

                    Jins_3[i + 1] = new SegmentLine2d(new Point2d(bjx, bjy1), new Point2d(bjx, bjy2));
                }

                //斜向筋
                var iStr = Jins_2.Last().StartPoint;
                var iEnd = Jins_2.Last().EndPoint;

                // Mirrors the last slanted bar; its crossing with the original gives the far end
                // of the span measured next.
                var iLine = new SegmentLine2d(new Point2d(-iStr.X, iStr.Y), new Point2d(-iEnd.X, iEnd.Y));

                var iCrossPoints = Jins_2.Last().IntersectPoint(iLine);

                if (iCrossPoints == null) return;

                var yyy = CrossPoints[0] - iCrossPoints[0];
                // Splits the span the same way. When rounding up, n2 becomes the shortfall 1 - n2;
                // otherwise it stays as the remainder.
                var rbw2 = yyy.Length(); var n2 = (rbw2 / fJJ); var m2 = Math.Truncate(n2); n2 -= m2;
                if (n2 > 0.3) { m2++; n2 = 1 - n2; }

                var jsl2 = (int)m2;

                if (jsl2 < 0)
                    return;

                // ff is the end offset along GN1 shared by every slanted auxiliary bar, taken 25
                // short of the measured distance.
                var ff = GN1 * (Jins_2[0].EndPoint - iStr) - 25;

                var GN2 = n[1].R();
                // Shifts the first bar by half of n2 spacings against GN2, spreading the leftover
                // between both ends.
                CrossPoints[0] -= GN2 * (n2 * fJJ * 0.5);

                var ist2 = CrossPoints[0] + GN1 * 25;
                var iEnd2 = CrossPoints[0] + GN1 * ff;

                // jsl2 + 1 equal-length bars stepped by fJJ along GN2, drawn later with their
                // mirror.
                Jins_4 = new SegmentLine2d[jsl2 + 1];
                Jins_4[0] = new SegmentLine2d(ist2, iEnd2);


                for (int i = 0; i < jsl2; i++)
                {
                    ist2 += GN2 * fJJ;
                    iEnd2 += GN2 * fJJ;
                    Jins_4[i + 1] = new SegmentLine2d(ist2, iEnd2);
                }
            }

            /// <summary>
            /// Returns positions in ascending order. isCore lays bars outward from the lower
            /// centres' row; otherwise bars go upward from the inset line bty.
            /// </summary>
            List<double> BuJing(UInt16[] mLength, Int32 sl, Int32 mJJ, double bty, bool isCore)
            {
                List<double> r = new List<double>();

                if (isCore)
                {
                    // Odd count: one bar on the row, then NN on each side at full spacing. Even
                    // count: the nearest bars sit half a spacing off the row. Count 4, spacing
                    // 200, row 500 gives 200, 400, 600, 800.
                    var M = sl % 2;

                    var NN = sl / 2;

                    var bj1 = Points_1[0].Y;

                    if (M > 0)
                    {
                        r.Add(bj1);
                        bj1 -= mJJ;
                    }
                    else
                        bj1 -= mJJ * 0.5;

                    for (int i = 0; i < NN; i++)
                    {
                        // Below the inset line, stop if the overshoot is half a spacing or more;
                        // otherwise place a last bar on the line. Row 500, spacing 250, inset 50,
                        // count 5: 500, 250, then 0 overshoots by 50, and 50/250 = 0.2, so a bar
                        // goes at 50.
                        if (bj1 < mLength[4])
                        {
                            var qaz = mLength[4] - bj1;

                            if (((qaz) / mJJ) >= 0.5) { break; }

                            r.Add(mLength[4]);

                            break;
                        }
                        r.Add(bj1); bj1 -= mJJ;
                    }
                    // Reversing makes the lower half ascending before the upper bars are appended.
                    r.Reverse();


                    bj1 = Points_1[0].Y + (M > 0 ? mJJ : mJJ * 0.5);
                    for (int i = 0; i < NN; i++)
                    {
                        // Upper bars stop once past the upper centre's Y.
                        if (bj1 > Points_1[2].Y)
                            break;
                        r.Add(bj1); bj1 += mJJ;
                    }
                }
                else
                {
                    var bj1 = bty;

                    // The first bar is always placed. Count 3, spacing 200, inset 50 gives 50,
                    // 250, 450, with the loop stopping early if the next position passes the upper
                    // centre.
                    for (int i = 0; i < sl; i++)
                    {
                        r.Add(bj1); bj1 += mJJ;

                        if (bj1 > Points_1[2].Y)
                            break;
                    }
                }

                return r;
            }
        }
        #endregion

        #region Command
        /// <summary>
        /// Creates a default entity and asks for its insertion point with a jig that previews it.
        /// Any status other than OK cancels; otherwise the entity is added between StartRecord and
        /// EndRecord.
        /// </summary>
        internal static void __DrawEquilateral_B(Editor e)
        {
            Equilateral_B en = new Equilateral_B();

            var mP = e.GetPoint("选择插入点:", new PlaceEntityJig(en));

            if (mP.Status != PromptStatus.OK)
                return;

            en.Point = mP.Value.To2d();

            e.StartRecord();

            e.AddEntity(en, true);

            e.EndRecord();
        }
        #endregion
    }
}
