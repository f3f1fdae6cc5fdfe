/*
 * Draws slab top bars interactively in a CAD editor and turns the user's selection into new bar
 * entities. SetValue stores the slab settings, a bar-number source, the default bar spec and the
 * continuous-pick flag in static fields, so it must be called before Draw. Draw repeats Draw2,
 * which collects the selected entities and picked point pairs, then hands them to FenXi. FenXi
 * sorts the entities into support lines, dimension texts and polylines, and reads a bar spec and a
 * layout mode into FanShi, Len_A and Len_B through FenXi2. It then sends the work to FenXi3 (no
 * mode) or FenXi4, and both build the bar through AddJing.
 */
using System.Collections.Generic;
using System.Linq;
using System;
using Grand;
using Snow;

namespace BasePlate
{
    internal static class PingGaiJinTool
    {
        /// <summary>
        /// Callback asked once per bar created, in AddJing, for the number text shown on that bar.
        /// </summary>
        static Func<string> GetHao = null;
        static 板属性 Setting = null;
        /// <summary>
        /// Default bar spec parsed from the settings; when it is null, Draw does nothing.
        /// </summary>
        static JB_2ZJ_JJ? ZJ = null;
        static FuHaoList FuHaoList=null;
        /// <summary>
        /// When true, Draw2 keeps asking for start/end pairs until the user cancels; when false, it
        /// takes a single pair.
        /// </summary>
        static bool isLianXu = false;
        /// <summary>
        /// Parses Setting.JJB through a local copy, so Extract's ref argument cannot change the
        /// setting itself. FuHaoList is the symbol table that ChaoBianHao later uses to look up
        /// layout modes.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static void SetValue(板属性 st, Func<string> f,   bool lianXu)
        {
            Setting = st;
            GetHao = f;
            string likeJJB = Setting.JJB;
            ZJ = JB_2ZJ_JJ.Extract(ref likeJJB,true);
            isLianXu = lianXu;
            FuHaoList = st.盖筋编号;
        }

        /// <summary>
        /// Keeps asking for one bar after another until Draw2 returns false, which happens when a
        /// selection or point pick is cancelled or no full pair of points was given.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static void Draw(Editor t )
        {
            if (!ZJ.HasValue) return;

            do
            {
                if (false == Draw2(t)) break;
            }
            while (true);
        }
        /// <summary>
        /// Returns false only on a cancelled selection or when no complete start/end pair was
        /// picked. An analysis that produces no bar still returns true, so the loop asks again.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static bool Draw2(Editor t)
        {
            var re = t.SelectEntityS("选择盖筋定位线(中心线):");
            if (re.Status != PromptStatus.OK)
                return false;

            List<Point2d> spt1 = new List<Point2d>();
            // Points are stored in pairs, even index for the start and odd for the end. A pick
            // cancelled halfway drops that unfinished pair.
            while (true)
            {
                var re1 = t.GetPoint("指定起点:");
                if (re1.Status != PromptStatus.OK)
                    break;
                var re2 = t.GetPoint("指定终点:", re1.Value);
                if (re2.Status != PromptStatus.OK)
                    break;

                spt1.Add(re1.Value.To2d());
                spt1.Add(re2.Value.To2d());

                if (!isLianXu)
                    break;
            }
            if (spt1.Count < 2)
                return false;



            List<Entity> PolylineS = new List<Entity>();
            List<Entity> RemoveS = new List<Entity>();
            List<Entity> OS = new List<Entity>();
            FenXi(re.Value, spt1, PolylineS, RemoveS, OS);

            if (OS.Count == 0)
                return true;
            // Adds the new bars and removes the consumed source entities between StartRecord and
            // EndRecord, so both changes are grouped in one recording.
            t.StartRecord();

            t.AddEntitys(OS);
            t.Remove(RemoveS);
            t.EndRecord();

            return true;
        }



        /// <summary>
        /// Origin for every offset measured along N. It is set from the first support line in FenXi
        /// and read later by isKuaYue and isKuaYue2, so those must run after FenXi sets it.
        /// </summary>
        static Point2d JiPot;


        /// <summary>
        /// Fills OS with at most one new bar and RemoveS with the selected entities that get used
        /// up. PolylineS receives the selected polylines, which are later used to test whether the
        /// slab extends past the supports.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static void FenXi(Entity[] EntityS, List<Point2d> PointS, List<Entity> PolylineS, List<Entity> RemoveS, List<Entity> OS)
        {
            List<mLine> LineS1 = new List<mLine>();
            List<mText> TextS1 = new List<mText>();
            foreach (var re1 in EntityS)
            {
                // Only segments longer than 200 count as support lines; the squared length is
                // compared against 200*200 to avoid a square root. Each keeps its start point and
                // the start-to-end direction after Normal().
                if (re1 is ISegment2D)
                {
                    ISegment2D re2 = re1 as ISegment2D;
                    Point2d p1 = re2.Start;
                    Point2d p2 = re2.End;

                    Vector2d re3 = re2.Start - re2.End;
                    if (re3.LengthSqrd() > 200 * 200)
                        LineS1.Add(new mLine(p1, (p2 - p1).Normal(), 0, re1));
                }
                else if (re1 is IPolyline2D)
                {
                    // Polylines are both kept for the extent test and always deleted once a bar is
                    // created.
                    PolylineS.Add(re1);
                    RemoveS.Add(re1);
                }
                else if (re1 is IText)
                {
                    IText re2 = re1 as IText;
                    string txt = JB.Replace(re2.Text, false);
                    TextS1.Add(new mText(re2.Angle, re2.MidPoint(), 0, txt, re1));

                }
                else if (re1 is AcDimLinear)
                {
                    AcText re2 = (re1 as AcDimLinear).ToText();
                    TextS1.Add(new mText(re2.Angle, re2.Point.To2d(), 0, re2.Text, re1));
                }
                else if (re1 is AcDimAligned)
                {
                    AcText re2 = (re1 as AcDimAligned).ToText();
                    TextS1.Add(new mText(re2.Angle, re2.Point.To2d(), 0, re2.Text, re1));
                }
                else if (re1 is DbAlignedDim)
                {
                    DbAlignedDim re2 = re1 as DbAlignedDim;
                    // For aligned and rotated dimensions, a text value above zero wins. Otherwise
                    // the measured length is used, placed at the first text entity found by
                    // exploding the dimension; when there is none, the dimension is skipped.
                    double val = Text.Val(re2.Text);
                    string txt = val > 0 ? val.ToString() : re2.Length.ToString();
                    var re = re1.Explode();
                    var re5 = re.FirstOrDefault(y => y is IText) as IText;
                    if (re5 != null)
                        TextS1.Add(new mText(re5.Angle, re5.Point.To2d(), 0, txt, re1));
                }
                else if (re1 is DbRotatedDim)
                {
                    DbRotatedDim re2 = re1 as DbRotatedDim;
                    double val = Text.Val(re2.Text);
                    string txt = val > 0 ? val.ToString() : re2.Length.ToString();
                    var re = re1.Explode();
                    var re5 = re.FirstOrDefault(y => y is IText) as IText;
                    if (re5 != null)
                        TextS1.Add(new mText(re5.Angle, re5.Point.To2d(), 0, txt, re1));
                }
            }
            // At least two long segments are needed. The first one, D1, is the reference for all
            // offsets.
            if (LineS1.Count < 2) return;




            mLine D1 = LineS1[0];

            {
                JiPot = D1.Pt;
                // D1.N runs along the reference line and N is perpendicular to it. N is multiplied
                // by Geometry.Reading(N), and every Len below is measured along this N, so its
                // sign decides which support sorts first (the left side).
                Vector2d N = D1.N.Rotate90();
                N *= Geometry.Reading(N);
                List<int> LooS = new List<int>();

                Point2d P1 = new Point2d();
                Point2d P2 = new Point2d();
                bool isBreak = true;
                // Each picked pair is projected onto D1's direction. Example: projections 200 and
                // 3200 give a span of 3000, which is added to LooS for the bar count. Spans under
                // 100 are ignored. Only the first valid pair sets P1/P2, which lie on D1's line.
                for (int i = 1; i < PointS.Count; i += 2)
                {
                    double p1 = D1.N * (PointS[i - 1] - JiPot);
                    double p2 = D1.N * (PointS[i] - JiPot);
                    double l = Math.Abs(p1 - p2);
                    if (l < 100)
                        continue;
                    LooS.Add((int)l);
                    if (isBreak)
                    {
                        P1 = JiPot + D1.N * p1;
                        P2 = JiPot + D1.N * p2;
                        isBreak = false;
                    }
                }
                // When no picked pair reaches 100, nothing is drawn.
                if (isBreak)
                    return;

                // A spec found among the selected texts replaces the default spec. FenXi2 also
                // resets and sets FanShi, Len_A and Len_B, so it must run before FenXi3 or FenXi4
                // is chosen.
                JB_2ZJ_JJ JJB = ZJ.Value;
                var _jj = FenXi2(D1.Pt, N, TextS1, RemoveS);
                if (_jj.HasValue)
                    JJB = _jj.Value;


                // Sorting by Len puts the texts in order along N, which FenXi3 relies on when it
                // takes the first, last or Last() text of a group.
                TextS1 = TextS1.OrderBy(ks => ks.Len).ToList();

                // Only lines within about 2.6° of parallel to D1 (|cos| >= 0.999) count as
                // supports. Their Len is the offset from D1 along N, so D1 itself gets 0.
                var xLineS = Utility.WhereAndRemove(LineS1, e => Math.Abs(e.N * D1.N) >= 0.999);
                if (xLineS.Count < 2)
                    return;
                for (int i = 0; i < xLineS.Count; i++)
                {
                    xLineS[i].Len = N * (xLineS[i].Pt - D1.Pt);
                }
                xLineS = xLineS.OrderBy(ks => ks.Len).ToList();
                // After sorting, a line less than 10 beyond the previous kept one counts as a
                // duplicate edge and is dropped. The index steps back so the next line is compared
                // with the one kept.
                for (int i = 1; i < xLineS.Count; i++)
                {
                    if (xLineS[i].Len - xLineS[i - 1].Len < 10)
                    {
                        xLineS.RemoveAt(i--);
                    }
                }
                if (xLineS.Count < 2)
                    return;

                // FanShi stays 0 unless ChaoBianHao matched a mode during FenXi2.
                if(FanShi==0)
                    FenXi3(LooS, P1, P2, N, xLineS, TextS1, JJB, PolylineS, OS);
                else
                    FenXi4(LooS, P1, P2, N, xLineS, TextS1, JJB, PolylineS, OS);
            }
        }



        /// <summary>
        /// Looks the text up in FuHaoList and expects a result of at least three comma-separated
        /// fields, where field 1 is the mode 1 to 3. For modes 1 and 2, field 2 is a single length
        /// A; for mode 3 it is A+B, e.g. "…,3,900+1200" gives A=900 and B=1200. Every length must
        /// be at least 10. Only on success does it write FanShi, Len_A and Len_B (B is 0 when the
        /// mode is not 3) and replace jb with the spec parsed from the looked-up string.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static bool ChaoBianHao(string txt, ref JB_2ZJ_JJ? jb)
        {
            string re8 = FuHaoList.FindText(txt);
            if (re8 == "")
                return false;

            string[] st = re8.Split(',');
            if (st.Length < 3)
                return false;
            int style = (int)Text.Val(st[1]);
            if (style < 1 || style > 3)//超钢筋标识
                return false;
            int A = 0;
            int B = 0;
            if (style < 3)//非跨越布筋
            {
                A = (int)Text.Val(st[2]);
                if (A < 10)
                    return false;
            }
            else
            {
                st = st[2].Split('+');
                if (st.Length < 2)
                    return false;
                A = (int)Text.Val(st[0]);
                B = (int)Text.Val(st[1]);
                if (A < 10 || B < 10)
                    return false;
            }
            FanShi=style;
            Len_A = A;
            Len_B = B;
            jb = JB_2ZJ_JJ.Extract(ref re8, false);
            return true;
        }

        /// <summary>
        /// Projects every polyline vertex onto N from JiPot. Returns true only when the slab
        /// reaches more than 100 past both the first and second support and its total extent is at
        /// least len. With no polylines it returns false.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static bool isKuaYue(Vector2d N, double len, List<mLine> LS, List<Entity> PolylineS)
        {
            if (PolylineS.Count == 0)
                return false;

            double low = 0, high = 0;
            bool first = true;
            foreach (var re1 in PolylineS)
            {
                if (re1 is IPolyline2D)
                {
                    IPolyline2D re2 = re1 as IPolyline2D;
                    for (int i = 0; i < re2.Count; i++)
                    {
                        double l = N * (re2[i] - JiPot);
                        if (first)
                        {
                            low = high = l;
                            first = false;
                        }
                        else
                        {
                            low = Math.Min(low, l);
                            high = Math.Max(high, l);
                        }
                    }
                }
            }
            return low < LS[0].Len - 100 && high > LS[1].Len + 100 && high - low >= len;
        }

        /// <summary>
        /// Classifies how far the polyline extent overhangs the first two supports, using a 100
        /// tolerance. 0 means within both (strict comparison). 3 or 4 means past both, with 3 when
        /// the left overhang is larger and 4 otherwise, ties included. 1 means the left side
        /// reaches below LS[0] and 2 covers everything else. Example: supports at 0 and 3000 with
        /// the slab from -500 to 2800 gives 1.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static int isKuaYue2(Vector2d N, List<mLine> LS, List<Entity> PolylineS)
        {
            if (PolylineS.Count == 0)
                return 0;

            double low = 0, high = 0;
            bool first = true;
            foreach (var re1 in PolylineS)
            {
                if (re1 is IPolyline2D)
                {
                    IPolyline2D re2 = re1 as IPolyline2D;
                    for (int i = 0; i < re2.Count; i++)
                    {
                        double len = N * (re2[i] - JiPot);
                        if (first)
                        {
                            low = high = len;
                            first = false;
                        }
                        else
                        {
                            low = Math.Min(low, len);
                            high = Math.Max(high, len);
                        }
                    }
                }
            }
            if (low > LS[0].Len - 100 && high < LS[1].Len + 100) return 0;
            if (low < LS[0].Len - 100 && high > LS[1].Len + 100) return LS[0].Len - low > high - LS[1].Len ? 3 : 4;//左侧和右侧出头
            if (low < LS[0].Len) return 1;
            return 2;
        }

        /// <summary>
        /// Layout mode and lengths written by ChaoBianHao and reset by FenXi2 for each bar. FanShi
        /// 0 sends FenXi, FenXi3 and FenXi4 down the non-mode path.
        /// </summary>
        static int FanShi = 0;
        static double Len_A = 0;
        static double Len_B = 0;

        //返回左侧伸开，左侧弯钩锚固，右侧伸出，右侧弯钩锚固
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static void FenXi3(List<int> LooS, Point2d SP, Point2d EP, Vector2d N, List<mLine> LS,List<mText> TextS, JB_2ZJ_JJ JJ, List<Entity> PolylineS, List<Entity> OS)
        {
            Point2d sp = new Point2d();
            Point2d ep = new Point2d();
            // Handles one span with a single length text. A text between the supports that exceeds
            // the span by more than 200 is the full bar length, centred. Example: span 3000 and
            // text 4000 give 500 added at each end. A text between the supports that is not long
            // enough falls through to the general layout below.
            if (LS.Count == 2 && TextS.Count == 1)
            {
                double s0 = Utility.Val(TextS[0].Text);
                double scl = LS[1].Len - LS[0].Len;
                if (TextS[0].Len > LS[0].Len && TextS[0].Len < LS[1].Len)
                {
                    if (s0 > scl + 200)
                    {
                        double len = (s0 - scl) * 0.5;
                        JiShuan1(SP, N, LS, TextS, out sp, out ep);
                        sp -= N * len;
                        ep += N * len;
                        int wan = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                        AddJing(LooS, N, sp, ep, JJ, 0.8, wan, wan, OS);
                        return;
                    }
                }
                else
                {
                    // Text outside the span: when the polylines overhang both supports over at
                    // least 60% of the text value, the bar is extended by the text value at both
                    // ends. Under 中部规则 0, half the span is taken off each extension.
                    if (isKuaYue(N, s0 * 0.6, LS, PolylineS))
                    {
                        if ((int)Setting.中部规则 == 0)
                            s0 -= scl * 0.5;
                        JiShuan1(SP, N, LS, TextS, out sp, out ep);
                        sp -= N * s0;
                        ep += N * s0;
                        int wan = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                        AddJing(LooS, N, sp, ep, JJ, 0.8, wan, wan, OS);
                        return;
                    }
                    double t1, t2;
                    t1 = t2 = 0;
                    // Default pull-back is the cover on both ends. The labelled side then gets its
                    // extension from 边部规则. When no rule value matches, that side keeps the cover
                    // pull-back.
                    t1 = -Setting.保护层;
                    t2 = t1;
                    int lg = 0;
                    int rg = 0;
                    // Not between the supports and left of the second one means the text is on the
                    // left. The left end gets the 板中 hook and the other end the 支座 hook; the else
                    // branch mirrors this.
                    if (TextS[0].Len < LS[1].Len)//左侧标注
                    {
                        if (Setting.边部规则 == 板属性.边部规则类型.标注到支座边)
                            t1 = s0;
                        else if (Setting.边部规则 == 板属性.边部规则类型.标注到支座中)
                            t1 = s0 - scl * 0.5;
                        else if ((int)Setting.边部规则 == 0)
                            t1 = s0 - scl - t2;
                        lg = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                        rg = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                    }
                    else
                    {
                        if (Setting.边部规则 == 板属性.边部规则类型.标注到支座边)
                            t2 = s0;
                        else if (Setting.边部规则 == 板属性.边部规则类型.标注到支座中)
                            t2 = s0 - scl * 0.5;
                        else if ((int)Setting.边部规则 == 0)
                            t2 = s0 - scl - t1;
                        rg = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                        lg = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                    }

                    JiShuan1(SP, N, LS, TextS, out sp, out ep);
                    sp -= N * t1;
                    ep += N * t2;
                    AddJing(LooS, N, sp, ep, JJ, 0.6, lg, rg, OS);
                    return;
                }
            }
            int rg2;
            // With no texts, or every text between the outer supports, the bar runs between the
            // outer supports through the middle of the first picked pair. It is pulled in by the
            // cover at both ends and gets 支座 hooks on both.
            if (TextS.Count == 0 || (TextS[0].Len >= LS[0].Len && TextS[TextS.Count - 1].Len <= LS[LS.Count - 1].Len))
            {
                JiShuan2(SP, EP, N, LS, out sp, out ep);
                sp += N * Setting.保护层;
                ep -= N * Setting.保护层;
                rg2 = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                AddJing(LooS, N, sp, ep, JJ, 0.5, rg2, rg2, OS);

                return;
            }
            //右侧伸长布筋
            JiShuan1(SP, N, LS, TextS, out sp, out ep);
            // Ends start pulled in by the cover. With an even number of support lines, both sides
            // are checked for texts; with an odd number, only one side is.
            double s1 = -Setting.保护层;
            double s2 = s1;
            bool isContinuum1 = true;
            bool isContinuum2 = true;
            int LG = 0;
            int RG = 0;
            if (LS.Count % 2 > 0)//跨数
            {
                //前侧连续性判断
                if (LS[1].Len - LS[0].Len > LS[2].Len - LS[1].Len)
                    isContinuum1 = false;
                // The odd-count test (at least three lines, so LS[2] exists) makes exactly one
                // side continuous: the left unless the first span is wider than the second.
                isContinuum2 = !isContinuum1;
            }
            if (isContinuum1)//判断是否连续，不连续扣保护层
            {
                // Texts in the left half of the first span are taken out of TextS, and the last of
                // them gives the left extension. When none exist, the left end keeps the cover
                // pull-back with a 支座 hook.
                double len = (LS[1].Len - LS[0].Len);
                var sh = Utility.WhereAndRemove(TextS, m => m.Len < LS[0].Len + len * 0.5);
                if (sh.Count > 0)
                {
                    s1 = Utility.Val(sh.Last().Text);
                    if ((int)Setting.中部规则 == 0)
                        s1 -= len * 0.5;
                    LG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                }
                else
                {
                    LG = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                }
            }
            else
            {
                // The non-continuous side is a fixed -25 pull-back with the 板中 hook.
                s1 = -25;
                LG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);

            }
            if (isContinuum2)
            {
                double len = (LS[LS.Count - 1].Len - LS[LS.Count - 2].Len);
                var sh = Utility.WhereAndRemove(TextS, m => m.Len > LS[LS.Count - 2].Len + len * 0.5);
                if (sh.Count > 0)
                {
                    s2 = Utility.Val(sh[0].Text);
                    if ((int)Setting.中部规则 == 0)
                        s2 -= len * 0.5;
                    RG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                }
                else
                {
                    RG = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                }
            }
            else
            {
                s2 = -25;
                RG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);

            }
            sp -= N * s1;
            ep += N * s2;
            // A text position factor of 0.8 is used for a single span and 0.5 for several.
            AddJing(LooS, N, sp, ep, JJ, LS.Count == 2 ? 0.8 : 0.5, LG, RG, OS);
        }



        /// <summary>
        /// Lays out a bar for FanShi 1 to 3. s1 and s2 are how far past the outer support
        /// intersections each end extends (negative values pull the end in), and LG/RG are the hook
        /// lengths. The base line always runs through the middle of the first picked pair.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static void FenXi4(List<int> LooS, Point2d SP, Point2d EP, Vector2d N, List<mLine> LS, List<mText> TextS, JB_2ZJ_JJ JJ, List<Entity> PolylineS, List<Entity> OS)
        {
            double s1 = 0;
            double s2 = 0;
            double scl = 0;
            int LG = 0;
            int RG = 0;
            if (LS.Count % 2 == 0)
            {
                if (FanShi == 1)
                {
                    // Mode 1 with an even number of lines: when the full width is below Len_A, the
                    // shortfall is added by overhang. With no overhang, or overhang on both sides,
                    // it is split equally (e.g. Len_A 4000 and width 3000 give 500 each), minus
                    // half of each end span under 中部规则 0. With one-sided overhang it all goes to
                    // that side plus the cover, and the other end gets the 支座 hook.
                    scl = LS[LS.Count - 1].Len - LS[0].Len;
                    if (scl < Len_A)
                    {
                        int aaa = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                        RG = LG =aaa;
                        int kua = isKuaYue2(N, LS, PolylineS);
                        if (kua > 2 || kua < 1)
                        {
                            s1 = s2 = (Len_A - scl) * 0.5;
                            if ((int)Setting.中部规则==0)
                            {
                                s1 -= (LS[1].Len - LS[0].Len) * 0.5;
                                s2 -= (LS[LS.Count - 1].Len - LS[LS.Count - 2].Len) * 0.5;
                            }
                        }
                        else if (kua == 1)
                        {
                            s1 = Len_A - scl+Setting.保护层;
                            s2 =- Setting.保护层;
                            RG = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                        }
                        else
                        {
                            s2 = Len_A - scl + Setting.保护层;
                            s1 = -Setting.保护层;
                            LG = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                        }
                    }
                    else
                    {
                        // Width at least Len_A: both ends are pulled in by the cover with 支座
                        // hooks.
                        s1 = s2 = -Setting.保护层;
                        int aaa = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                        RG = LG = aaa;
                    }
                }
                else if (FanShi == 3)
                {
                    // Mode 3 gives the larger of A and B to the side with the larger overhang.
                    // When isKuaYue2 is not 3 or 4, both extensions start at 0 before the 中部规则
                    // reduction.
                    int kua = isKuaYue2(N, LS, PolylineS);
                    if (kua == 3)
                    {
                        s1 = Math.Max(Len_A, Len_B);
                        s2 = Math.Min(Len_A, Len_B);
                    }
                    else if (kua == 4)
                    {
                        s2 = Math.Max(Len_A, Len_B);
                        s1 = Math.Min(Len_A, Len_B);
                    }
                    if ((int)Setting.中部规则 == 0)
                    {
                        s1 -= (LS[1].Len - LS[0].Len) * 0.5;
                        s2 -= (LS[LS.Count - 1].Len - LS[LS.Count - 2].Len) * 0.5;
                    }
                    int aaa = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                    RG = LG = aaa;
                }
                else if (FanShi == 2)
                {
                    // Mode 2 puts Len_A on the left only when isKuaYue2 returns 3; every other
                    // result puts it on the right. The extended end gets the 板中 hook, and the
                    // other end is pulled in by the cover with the 支座 hook.
                    int kua = isKuaYue2(N, LS, PolylineS);
                    if (kua == 3)
                    {
                        s1 = Len_A;
                        s2 = -Setting.保护层;
                        LG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                        RG = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                    }
                    else
                    {
                        s2 = Len_A;
                        s1 = -Setting.保护层;
                        LG = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                        RG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                    }
                }
            }
            else
            {


                //前侧连续性判断
                bool isContinuum1 = LS[1].Len - LS[0].Len > LS[2].Len - LS[1].Len;
                // With an odd line count, isContinuum1 is true when the first span is wider than
                // the second. The side picked by isContinuum2 gets a fixed -25 pull-back with the
                // 板中 hook, and the mode settles only the opposite end.
                bool isContinuum2 = !isContinuum1;
                if (isContinuum2)//判断是否连续，不连续扣保护层
                {
                    RG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                    s2 = -25;
                }
                else
                {
                    LG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                    s1 = -25;
                }
                if (FanShi == 1)
                {
                    scl = LS[LS.Count - 1].Len - LS[0].Len;
                    // Mode 1: a shortfall below Len_A is added to the opposite end together with
                    // 25. Otherwise that end is pulled in by the cover with a 支座 hook.
                    if (scl < Len_A)
                    {
                        if (isContinuum2)
                        {
                            s1 = Len_A - scl + 25;
                            LG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                        }
                        else
                        {
                            s2 = Len_A - scl + 25;
                            RG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                        }
                    }
                    else
                    {
                        if (isContinuum2)
                        {
                            s1 = -Setting.保护层;
                            LG = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                        }
                        else
                        {
                            s2 = -Setting.保护层;
                            RG = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                        }
                    }
                }
                else if (FanShi == 3)
                {
                    if (isContinuum2)
                    {
                        s1 = -Setting.保护层;
                        LG = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                    }
                    else
                    {
                        s2 = -Setting.保护层;
                        RG = (int)Exp.Eval(Setting.支座弯钩, false, "直径", JJ.ZJ1);
                    }

                }
                else if (FanShi == 2)
                {
                    // Mode 2 extends the opposite end by Len_A, minus half of the adjacent end
                    // span under 中部规则 0.
                    if (isContinuum2)
                    {
                        s1 = Len_A;
                        if ((int)Setting.中部规则 == 0)
                            s1 -= (LS[1].Len - LS[0].Len) * 0.5;
                        LG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                    }
                    else
                    {
                        s2 = Len_A;
                        if ((int)Setting.中部规则 == 0)
                            s2 -= (LS[LS.Count - 1].Len - LS[LS.Count - 2].Len) * 0.5;
                        RG = (int)Exp.Eval(Setting.板中弯钩, false, "直径", JJ.ZJ1);
                    }
                }

            }



            Point2d sp = new Point2d();
            Point2d ep = new Point2d();
            JiShuan2(SP, EP, N, LS, out sp, out ep);
            sp -= N * s1;
            ep += N * s2;
            AddJing(LooS, N, sp, ep, JJ, LS.Count == 2 ? 0.8 : 0.5, LG, RG, OS);
        }



















        /// <summary>
        /// Builds one bar entity and appends it to OS. The count is the sum of Utility.GetSL over
        /// every picked span after taking off hj. hj is the absolute value of the 起步距 expression,
        /// evaluated with JJ.JJ for the listed names, then doubled. Spacing JJ.JJ and 0.3 are
        /// passed on to GetSL.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static void AddJing(List<int> LooS, Vector2d N, Point2d sp, Point2d ep, JB_2ZJ_JJ JJ, double pt, int lg, int rg, List<Entity> OS)
        {

            int sl = 0;
            int hj = Math.Abs((int)Exp.Eval(Setting.起步距, false, "分布,布筋方式", JJ.JJ)) * 2;
            foreach (var re in LooS)
                sl += Utility.GetSL(re - hj, (int)JJ.JJ, 0.3);
            // ep is moved back along N by the amount 板属性.取整(2, length) returns for the current bar
            // length, so the final length depends on that helper.
            ep -= N * 板属性.取整(2, (ep - sp).Length());
            SL_2JB_2ZJ SL = new SL_2JB_2ZJ(sl, JJ);
            SteelLine shag = new SteelLine(SL, sp, ep, pt);
            shag.BZstring = "板面筋" + JJ.JJ;
            // Draws a new number from the callback for every bar built.
            shag.NumString = GetHao();
            shag.Layer = "钢筋-底筋";
            shag.YuanCai = Setting.YuanCan;
            // Hooks of 20 or less are treated as none, leaving that end without a SteelEnd_1.
            if (lg > 20)
                shag.LEnd = new SteelEnd_1(lg);
            if (rg > 20)
                shag.REnd = new SteelEnd_1(rg);
            shag.TextHeight1 = shag.TextHeight2 = shag.TextHeight3 = Setting.字高;
            // Joint layout is worked out last, after the ends, text heights and settings are in
            // place.
            shag.JeTouJiShuan((JointType)Setting.JeTouType, Setting.JeTouLong);
            OS.Add(shag);
        }

        /// <summary>
        /// 计算线段交点
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static void JiShuan1(Point2d SP, Vector2d N, List<mLine> LS, List<mText> TextS, out Point2d sp, out Point2d ep)
        {
            sp = new Point2d();
            ep = new Point2d();

            Line2d L1 = new Line2d();
            Line2d L2 = new Line2d();
            Line2d L = new Line2d();

            // N1 runs along the supports. The bar line is placed halfway between the lowest and
            // highest text offsets across N, then intersected with the first and last supports. At
            // least one text is required because TextS[0] is read; each caller checks for this.
            Vector2d N1 = N.Rotate90();
            double s0 = N1 * (TextS[0].Pt - SP);
            double s1 = s0;
            for (int i = 1; i < TextS.Count; ++i)
            {
                double s2 = N1 * (TextS[i].Pt - SP);
                s0 = Math.Min(s2, s0);
                s1 = Math.Max(s2, s1);
            }
            s0 += (s1 - s0) * 0.5;
            L1.Point = LS[0].Pt;
            L1.Vector = LS[0].N;
            L2.Point = LS[LS.Count - 1].Pt;
            L2.Vector = LS[LS.Count - 1].N;
            L.Point = SP + N1 * s0;
            L.Vector = N;
            sp = L.IntersectPoint(L1);
            ep = L.IntersectPoint(L2);
        }





        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static void JiShuan2(Point2d SP, Point2d EP, Vector2d N, List<mLine> LS, out Point2d sp, out Point2d ep)
        {
            sp = new Point2d();
            ep = new Point2d();

            Line2d L1 = new Line2d();
            Line2d L2 = new Line2d();
            Line2d L = new Line2d();

            // Same intersection as JiShuan1, but the bar line goes through the midpoint of SP and
            // EP, the first valid picked pair.
            L1.Point = LS[0].Pt;
            L1.Vector = LS[0].N;
            L2.Point = LS[LS.Count - 1].Pt;
            L2.Vector = LS[LS.Count - 1].N;
            L.Point = SP + (EP - SP) * 0.5;
            L.Vector = N;
            sp = L.IntersectPoint(L1);
            ep = L.IntersectPoint(L2);
        }

        /// <summary>
        /// Resets the mode state, then takes every text that parses as a bar spec out of TextS.
        /// Only the first is kept and its entity removed. Integer texts almost parallel to N (|cos|
        /// &gt; 0.996) get their offset as Len and are removed. Without a spec text it returns ZJ.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static JB_2ZJ_JJ? FenXi2(Grand.Point2d SP, Grand.Vector2d N, List<mText> TextS, List<Entity> RemoveS)
        {
            FanShi = 0;
            Len_A = Len_B   = 0;
            JB_2ZJ_JJ? re = null;
            for (int i = 0; i < TextS.Count; i++)
            {
                var txt = TextS[i].Text;
                var re1 = JB_2ZJ_JJ.Extract(ref txt, false);
                if (re1.HasValue)
                {
                    if (!re.HasValue)
                    {
                        re = re1;
                        RemoveS.Add(TextS[i].E);
                    }
                    TextS.RemoveAt(i--);
                }
            }
            bool need6 = true;
            for (int i = 0; i < TextS.Count; i++)
            {
                if (Utility.isInteger(TextS[i].Text) && Math.Abs(TextS[i].N * N) > 0.996)
                {
                    TextS[i].Len = N * (TextS[i].Pt - SP);
                    // Any length text above 100 means explicit lengths exist, so the mode lookup
                    // below is skipped.
                    if (Grand.Text.Val(TextS[i].Text) > 100)
                    {
                        need6 = false;
                    }
                    RemoveS.Add(TextS[i].E);
                }
            }
            if (!re.HasValue)
            {
                re = ZJ;
            }
            // When no length text was found, the first remaining text that ChaoBianHao resolves
            // sets the mode and spec, and TextS is cleared so FenXi3 and FenXi4 see no texts. If
            // none resolves, the fixed string below is tried, which leaves FanShi at 0 when its
            // lookup fails.
            if (need6)
            {
                for (int i = 0; i < TextS.Count; i++)
                {
                    if (ChaoBianHao(TextS[i].Text, ref re))
                    {
                        TextS.Clear();
                        need6 = false;
                        break;
                    }
                }
            }
            if (need6)
            {
                ChaoBianHao("6-16@100", ref re);
            }
            return re;
        }

        /// <summary>
        /// A support line with its start point, its direction and Len, its offset along N from D1.
        /// Len is 0 until FenXi sets it.
        /// </summary>
        private class mLine
        {
            public Point2d Pt;
            public Vector2d N;
            public double Len;
            public Entity E;
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            public mLine(Point2d pt, Vector2d v, double len, Entity e)
            {
                Pt = pt;
                N = v;
                Len = len;
                E = e;
            }
        }

        /// <summary>
        /// A text candidate whose N is the unit vector of its angle, taken in radians. Len stays 0
        /// unless FenXi2 sets it, and the text is stored trimmed.
        /// </summary>
        private class mText
        {
            public Point2d Pt;
            public Vector2d N;
            public double Len;
            public Entity E;
            public string Text;
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            public mText(double a, Point2d pt, double len, string txt, Entity e)
            {
                Pt = pt;
                N = new Vector2d(Math.Cos(a), Math.Sin(a));
                Len = len;
                E = e;
                Text = txt.Trim();
            }
        }
    }
}
