/*
 * Builds one SpecialLine from a user selection. SetValue must run first: it stores the settings
 * and the number callback, and parses a default value from the settings. Draw then asks for
 * entities and two frame points. FenXi keeps the long straight segments near parallel to the first
 * one and orders them by their offset across that direction. FenXi2 picks the boundary lines and
 * edge gaps, FenXi4 and FenXi3 turn the gaps into left and right values, and FenXi5 lets a
 * selected text replace the parsed default.
 */
using Grand;
using Snow;
using System;
using System.Collections.Generic;
using System.Linq;


namespace BasePlate
{
    static class PingBanDiJinDanXiangTool
    {
        /// <summary>
        /// Called once per built line to fill NumString, so it must be set through SetValue before
        /// Draw reaches FenXi.
        /// </summary>
        internal static Func<string> GetHao;
        internal static 板属性 Setting = null;

        /// <summary>
        /// Default parsed from Setting.JJB by SetValue; while it has no value, Draw does nothing.
        /// </summary>
        static JB_2ZJ_JJ? ZJ1 = null;

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static void SetValue(板属性 st, Func<string> f)
        {
            Setting = st;
            GetHao = f;
            string jg = Setting.JJB;
            // Extract gets a copy of JJB in jg, so Setting.JJB itself is not passed by ref.
            ZJ1 = JB_2ZJ_JJ.Extract(ref jg, true);
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static void Draw(Snow.Editor t)
        {
            // Covers both a missing SetValue call and a JJB string that Extract could not parse.
            if (!ZJ1.HasValue)
                return;
            PromptEntitySResult r1 = t.SelectEntityS("请选择对象线<>", null);
            if (r1.Status != PromptStatus.OK)
                return;
            PromptPointResult r2 = t.GetPoint("请指定框线起点<>");
            if (r2.Status != PromptStatus.OK)
                return;
            PromptPointResult r3 = t.GetPoint("请指定框线的另一个端点<>", r2.Value);
            if (r3.Status != PromptStatus.OK)
                return;
            List<Entity> OS = new List<Entity>();
            FenXi(r1.Value, OS, r2.Value.To2d(), r3.Value.To2d());
            // Nothing is recorded or added when FenXi rejects the selection, for example when
            // fewer than two usable segments remain.
            if (OS.Count == 0)
                return;
            // The new entities are added only between StartRecord and EndRecord.
            t.StartRecord();
            t.AddEntitys(OS);
            t.EndRecord();
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static void FenXi(Entity[] EntityS, List<Entity> OS, Point2d SP, Point2d EP)
        {
            List<Tuple<Point2d, Vector2d, double, Entity>> LS = new List<Tuple<Point2d, Vector2d, double, Entity>>();
            List<Tuple<double, Point2d, string, Entity>> TS = new List<Tuple<double, Point2d, string, Entity>>();
            List<Entity> PolylineS = new List<Entity>();
            foreach (Entity en in EntityS)
            {
                if (en is ISegment2D)
                {
                    ISegment2D seg = (ISegment2D)en;
                    Point2d s = seg.Start;
                    Point2d e = seg.End;
                    // Only segments longer than 200 count, since their squared length is compared
                    // with 200 * 200 = 40000.
                    if ((seg.Start - seg.End).LengthSqrd() > (200 * 200))
                        LS.Add(new Tuple<Point2d, Vector2d, double, Entity>(
                            s, (e - s).Normal(), 0, en));
                }
                else if (en is IPolyline2D)
                {
                    PolylineS.Add(en);
                }
                else if (en is IText)
                {
                    IText txt = (IText)en;
                    string jg = JB.Replace(txt.Text, false);
                    // Only texts that still match this pattern after JB.Replace are kept, so every
                    // TS entry already passes the same test FenXi5 applies.
                    if (JB_2ZJ_JJ.isJB_2ZJ_JJ(jg))
                    {
                        TS.Add(new Tuple<double, Point2d, string, Entity>(
                            txt.Angle, txt.Point.To2d(),
                            jg, en));
                    }
                }
            }
            if (LS.Count < 2)
                return;
            double D12;
            Vector2d D1;
            // The first long segment sets the reference direction D1 and its start D2 sets the
            // origin for all offsets.
            D1 = LS[0].Item2;
            Point2d D2 = LS[0].Item1;
            {
                // D3 is perpendicular to the segments and becomes the axis along which their
                // offsets are measured.
                Vector2d D3 = D1.Rotate90();
                {
                    D3 *= Geometry.Reading(D3);
                    // D12 is the signed length of the picked frame projected on D1; a frame
                    // shorter than 100 along the segments is rejected.
                    D12 = D1 * (EP - SP);
                    if (Math.Abs(D12) < 100)
                        return;
                    // Moves EP onto the line through SP parallel to D1, so the frame always runs
                    // exactly along the segments.
                    EP = SP + D1 * D12;
                    // |cos| ≥ 0.999 sorts the segments by whether they lie within about 2.6° of D1
                    // in either direction.
                    LS = LS.WhereAndRemove(e =>
                        Math.Abs(e.Item2 * D1) >= 0.999);
                    if (LS.Count < 2)
                        return;
                    Line2d L1 = new Line2d() { Point = D2, Vector = D3 };
                    for (int ij = 0; ij < LS.Count; ij++)
                    {
                        D1 = LS[ij].Item2;
                        D2 = LS[ij].Item1;
                        {
                            // Each segment's infinite line is intersected with L1, the
                            // perpendicular through the first segment's start.
                            Point2d T1 = L1.IntersectPoint(new Line2d()
                            {
                                Point = D2,
                                Vector = D1
                            });
                            // Item3 becomes the segment's signed position along L1.Vector, so
                            // parallel segments can be sorted across their direction.
                            double v1 = L1.Vector * (T1 - L1.Point);
                            LS[ij] = new Tuple<Point2d, Vector2d, double, Entity>(D2,
                                D1, v1, LS[ij].Item4);
                        }
                    }
                }
            }
            LS = LS.OrderBy(g => g.Item3).ToList();
            for (int ij = 1; ij < LS.Count; ij++)
            {
                // Drops a line closer than 10 to the one kept before it; ij-- makes the next one
                // compare with that same kept line. Offsets 0, 5, 12 keep 0 and 12.
                if (LS[ij].Item3 - LS[ij - 1].Item3 < 10)
                {
                    LS.RemoveAt(ij--);
                }
            }
            if (LS.Count < 2)
                return;
            JB_2ZJ_JJ D4 = ZJ1.Value;
            // D4 starts as the parsed default and is replaced when a matching text was selected.
            FenXi5(TS, PolylineS, ref D4);
            Line2d T4;
            Line2d T5;
            double W1, W2;
            W1 = 0;
            W2 = 0;
            T4 = new Line2d();
            T5 = new Line2d();
            FenXi2(LS, ref T4, ref T5, ref W1, ref W2);
            string v5 = Setting.InSeat;
            // Converts the raw edge gaps into the left and right values, using the InSeat
            // expression from the settings.
            FenXi4(v5, ref W1, ref W2);
            SpecialLine l2 = new SpecialLine(D4, T4, T5, SP, EP);
            l2.LinVal = (int)W1;
            l2.RinVal = (int)W2;
            l2.NumString = GetHao();
            l2.Layer = "E筋上线";
            l2.TextHeight1 = l2.TextHeight2 = l2.TextHeight3 = Setting.字高;
            // The start-step expression is evaluated with D4.JJ, and the result is truncated to
            // int and made non-negative.
            l2.QbLong = Math.Abs((int)Exp.Eval(Setting.起步距, false, "所有描述", D4.JJ));
            OS.Add(l2);
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static void FenXi2(List<Tuple<Point2d, Vector2d, double, Entity>> LS, ref Line2d sL, ref Line2d eL, ref double sW, ref double eW)
        {
            // With exactly two lines, both are the boundaries and sW and eW stay at their caller's
            // 0.
            if (LS.Count > 2)
            {
                // With an even count above two, the outermost line on each side becomes an edge
                // gap. For offsets 0, 30, 970, 1000, the boundaries are 30 and 970 and both gaps
                // are 30.
                if (LS.Count % 2 == 0)
                {
                    sL.Point = LS[1].Item1;
                    sL.Vector = LS[1].Item2;
                    eL.Point = LS[LS.Count - 2].Item1;
                    eL.Vector = LS[LS.Count - 2].Item2;
                    sW = Math.Abs(LS[1].Item3 - LS[0].Item3);
                    eW = Math.Abs(LS[LS.Count - 1].Item3 - LS[LS.Count - 2].Item3);
                }
                else
                {
                    // With an odd count, only the smaller outer gap is split off. For 0, 30, 1000
                    // the first gap 30 is less than 970, so the start is at 30, sW = 30 and eW
                    // stays 0.
                    if (Math.Abs(LS[1].Item3 - LS[0].Item3) >= Math.Abs(LS[2].Item3 - LS[1].Item3))
                    {
                        sL.Point = LS[0].Item1;
                        sL.Vector = LS[0].Item2;
                        eL.Point = LS[LS.Count - 2].Item1;
                        eL.Vector = LS[LS.Count - 2].Item2;
                        eW = Math.Abs(LS[LS.Count - 1].Item3 - LS[LS.Count - 2].Item3);
                    }
                    else
                    {
                        sL.Point = LS[1].Item1;
                        sL.Vector = LS[1].Item2;
                        eL.Point = LS[LS.Count - 1].Item1;
                        eL.Vector = LS[LS.Count - 1].Item2;
                        sW = Math.Abs(LS[1].Item3 - LS[0].Item3);
                    }
                }
            }
            else
            {
                sL.Point = LS[0].Item1;
                sL.Vector = LS[0].Item2;
                eL.Point = LS[1].Item1;
                eL.Vector = LS[1].Item2;
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static void FenXi3(string v, ref double W)
        {
            // Gaps under 20, including the 0 left by FenXi2, always give -25 before the expression
            // is consulted. With no expression, larger gaps give 0.
            if (W < 20)
                W = -25;
            else if (string.IsNullOrWhiteSpace(v))
                W = 0;
            else
                W = Exp.Eval(v, false, "单侧边距", W);
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static void FenXi4(string v, ref double sW, ref double eW)
        {
            FenXi3(v, ref sW);
            FenXi3(v, ref eW);
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static void FenXi5(List<Tuple<double, Point2d, string, Entity>> ts,
            List<Entity> PolylineS, ref JB_2ZJ_JJ xJ)
        {
            // Stops at the first matching text, so with several selected texts only the earliest
            // in selection order counts.
            for (int ij = 0; ij < ts.Count; ij++)
            {
                if (JB_2ZJ_JJ.isJB_2ZJ_JJ(ts[ij].Item3))
                {
                    xJ = new JB_2ZJ_JJ(ts[ij].Item3);
                    PolylineS.Add(ts[ij].Item4);
                    return;
                }
            }
        }
    }
}
