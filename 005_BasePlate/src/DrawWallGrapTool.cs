/*
 * Draws framed walls and their reinforcing bars from points picked in an editor, snapping the
 * picked ends to the centerline of an existing wall outline. SetValue stores the wall properties
 * and the name supplier in static fields that every later call reads, so it must run before Draw.
 * Draw repeats Draw2, which asks for two points (four in U型 mode) and hands them to FeXiPoint or
 * FeXiPoint2. Those snap the ends through FindInWall, which uses SeleLine and GetWall, then build
 * a WallGrap and fill it through AddSteelLine. Each finished wall is added between its own
 * StartRecord/EndRecord pair.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Snow;
using Grand;

namespace BasePlate
{
    /// <summary>
    /// 绘制框架墙
    /// </summary>
    static class DrawWallGrapTool
    {
        /// <summary>
        /// Shared by every method here and set by SetValue; FeXiPoint2 changes its Fang for a
        /// moment and then restores it.
        /// </summary>
        static WallGrapControl.WallProperty Wall;
        /// <summary>
        /// Supplies the Name of each new wall and is called once per wall.
        /// </summary>
        static Func<String> GetHao;
        /// <summary>
        /// 绘制归绘
        /// </summary>
        static internal void SetValue(WallGrapControl.WallProperty w, Func<String> gao)
        {
            DrawWallGrapTool.Wall = w;
            DrawWallGrapTool.GetHao = gao;
        }
        /// <summary>
        /// 主绘制过程
        /// </summary>
        /// <param name="t"></param>
        static internal void Draw(Editor t)
        {
            while (Draw2(t)) ;
        }
        /// <summary>
        /// 绘制子程序程序
        /// </summary>
        /// <returns></returns>
        static bool Draw2(Editor t)
        {
            List<Entity> OS = new List<Entity>();
            if (Wall.Fang == WallGrapControl.WallProperty_WanGou.U型)
            {
                PromptPointResult Pr1 = t.GetPoint("请输入起点");
                // In U型 mode, cancelling any of the four prompts ends the Draw loop.
                if (Pr1.Status != PromptStatus.OK) return (false);
                PromptPointResult Pr2 = t.GetPoint("请输入第二点", Pr1.Value);
                if (Pr2.Status != PromptStatus.OK) return (false);
                PromptPointResult Pr3 = t.GetPoint("请输入第三点", Pr2.Value);
                if (Pr3.Status != PromptStatus.OK) return (false);
                PromptPointResult Pr4 = t.GetPoint("请输入第四点", Pr3.Value);
                if (Pr4.Status != PromptStatus.OK) return (false);
                FeXiPoint2(Pr1.Value.To2d(), Pr2.Value.To2d(), Pr3.Value.To2d(), Pr4.Value.To2d(), (int)Wall.Width,OS, t);
            }
            else
            {
                PromptPointResult Pr1 = t.GetPoint("请输入起点");
                if (Pr1.Status != PromptStatus.OK) return (false);
                PromptPointResult Pr2 = t.GetPoint("请输入终点", Pr1.Value);
                // Cancelling the end point returns true, so Draw asks again for a fresh start
                // point; only cancelling the start point ends the loop.
                if (Pr2.Status != PromptStatus.OK) return true;
                FeXiPoint(Pr1.Value.To2d(), Pr2.Value.To2d(), (int)Wall.Width, OS, t);
            }
            if (OS.Count == 0) return (true);
            // The additions are grouped between StartRecord and EndRecord as one record.
            t.StartRecord();
            t.AddEntitys(OS);
            t.EndRecord();
            return (true);
        }
        /// <summary>
        /// 寻找两点间有效框架墙
        /// </summary>
        /// <param name="sp">端点 </param>
        /// <param name="ep"></param>
        /// <param name="qw">墙 厚</param>
        /// <param name="t"></param>
        /// <returns></returns>
        static List<SegmentLine2d> FindInWall(ref Point2d sp, ref Point2d ep, int qw, Editor t)
        {
           Vector2d vec = (ep - sp).Normal();
            vec.Rotate90();
            List<SegmentLine2d> ls = SeleLine(t, sp, ep, qw);
            // With fewer than two nearby lines no wall pair can exist, so sp and ep are left
            // unchanged.
            if (ls == null || ls.Count < 2)
            {
                return ls;
            }
            Line2d l = new Line2d(sp, vec);
            Point2d mp = sp + (ep - sp) / 2;
            // Each candidate line is tested against the lines after it, and the first wall found
            // wins.
            for (int i = 0; i < ls.Count - 1; i++)
            {
                Line2d? Wa = GetWall(ls[i], ls, i + 1, qw, l, mp);
                if (Wa.HasValue)
                {
                    Line2d f = Wa.Value;
                    // f.Vector is a unit vector, so sd and ed are the positions of sp and ep along
                    // the centerline, and both points become their perpendicular projections onto
                    // it; e.g. a centerline through (0,100) along X moves sp (30,40) to (30,100).
                    double sd = f.Vector * (sp - f.Point);
                    double ed = f.Vector * (ep - f.Point);
                    sp = f.Point + f.Vector * sd;
                    ep = f.Point + f.Vector * ed;
                    break;
                }
            }
            return ls;
        }
        /// <summary>
        /// A single straight wall: the ends are snapped, the WallGrap is built with the configured
        /// width and height, the bars are added and the wall is named.
        /// </summary>
        static void FeXiPoint(Point2d sp, Point2d ep, int qw, List<Entity> OS, Editor t)
        {
            var ls = FindInWall(ref sp, ref ep, qw, t);
            WallGrap W = new WallGrap(sp, ep, Wall.Width, Wall.Height);
            AddSteelLine(ls,W);
            W.Name = GetHao();
            W.LaGou = Wall.LaGou;
            OS.Add(W);
        }

        /// <summary>
        /// A U-shaped wall that runs from p1 to p4; p2 and p3 only set the offsets used to cut and
        /// end the two horizontal bars.
        /// </summary>
        static void FeXiPoint2(Point2d p1,Point2d p2,Point2d p3,Point2d p4, int qw, List<Entity> OS, Editor t)
        {
            var ls=FindInWall(ref p1, ref p4, qw, t);
            WallGrap W = new WallGrap(p1, p4, Wall.Width, Wall.Height);
            W.Name = GetHao();
            W.LaGou = Wall.LaGou;
            // Under 对向, FindWg returns -1 for every hook while the bars are built; U型 is set back
            // straight afterwards.
            Wall.Fang = WallGrapControl.WallProperty_WanGou.对向;
            AddSteelLine(ls, W);
            Wall.Fang = WallGrapControl.WallProperty_WanGou.U型;

            OS.Add(W);
            // With three bars, index 0 is the tie that AddSteelLine adds first, so the two
            // horizontal bars are 1 and 2; otherwise they are 0 and 1.
            SteelLine s1 = W.SteelLineCount == 3 ? W.PickSteelLine(1) : W.PickSteelLine(0);
            SteelLine s2 = W.SteelLineCount == 3 ? W.PickSteelLine(2) : W.PickSteelLine(1);
            var v = (p4 - p1);
            Vector2d v2 = v.Normal();
            int rd = Geometry.Reading(v2);
            // These are the distances of p2, p3 and p4 from p1, measured along p1→p4; e.g. p2 at
            // 1000, p3 at 3000 and p4 at 4000 give sw = {1000, 3000, 4000}.
            double[] sw = new double[3] { v2 * (p2 - p1), v2 * (p3 - p1), v2 * (p4 - p1) };
            // If any of these spans is shorter than 50, the bars stay straight as they were added.
            if (sw[0] < 50 || sw[2] - sw[1] < 50 || sw[1] - sw[0] < 50)
            {
                return;
            }
            // Da is Wall.DaJie evaluated with 固锚筋 bound to the larger ZJ1 of the two bars.
            int Da = (int)Exp.Eval(Wall.DaJie, false, "固锚筋",
                Math.Max(s1.JBZJ.ZJ1, s2.JBZJ.ZJ1));
            // The end width is the wall thickness minus BF2 on each side, and never below 100.
            qw -= Wall.BF2*2;
            if (qw < 100) qw = 100;
            // The bars are reshaped only when the gap from p2 to p3 is at least Da.
            if (sw[1] - sw[0] >= Da)
            {
                // Each bar end grows by BF − BF2, so the bars end up inset by BF2 from the wall
                // ends instead of by BF.
                s1.StartPoint -= v2 * (Wall.BF - Wall.BF2);
                s1.EndPoint += v2 * (Wall.BF -Wall.BF2);
                s2.StartPoint -= v2 * (Wall.BF - Wall.BF2);
                s2.EndPoint += v2 * (Wall.BF - Wall.BF2);
                // s1 keeps only a start end, whose second argument is -(sw[0]+Da), and its end is
                // pulled back by sw[2]−sw[1]; with the example above and Da 400 these are -1400
                // and 1000.
                s1.LEnd = new SteelEnd_2(qw, -((int)sw[0]+Da), 90, rd == -1);
                s1.REnd = null;
                s1.EndPoint -= v2 * (sw[2] - sw[1]);
                // s2 is reversed so its start lies at the p4 side; it then gets the mirrored end
                // -(sw[2]−sw[1]+Da), and its new end moves by sw[0].
                var tt = s2.StartPoint;
                s2.StartPoint = s2.EndPoint;
                s2.EndPoint = tt;
                s2.LEnd = new SteelEnd_2(qw, -((int)(sw[2] - sw[1])+Da), 90, rd != -1);
                s2.REnd = null;
                s2.EndPoint += v2 * sw[0];
            }
        }
        /// <summary>
        /// 向墙体中加入墙筋
        /// </summary>
        /// <param name="wall"></param>
        static void AddSteelLine(List<SegmentLine2d> sls,WallGrap wall)
        {
            // jbs holds the bar specs: jbs[0] for the +v2 bar, jbs[1] as the tie when there are
            // three or more, and the last one used for the −v2 bar.
            var jbs = Wall.GetJbs();
            if (jbs == null || jbs.Length == 0) return;
            var v1 = (wall.EPoint - wall.SPoint).Normal();
            var v2 = v1.Rotate90();
            // rd multiplies the hook sign that FindWg returns.
            int rd = Geometry.Reading(v1);
            double qw = wall.Width * 1.0;
            qw /= 2;
            // By default, bar ends are inset by BF from each end of the wall.
            Point2d LineEnd1 = wall.SPoint+v1*Wall.BF;
            Point2d LineEnd2 = wall.EPoint - v1 * Wall.BF;
            SL_2JB_2ZJ_JJ jj;
            // 箍筋型 draws only a stirrup from jbs[0]: it is inset by BF2, shifted Width+350 along
            // −v2, and drawn only for walls at least 100 wide; no horizontal bars follow.
            if (Wall.Fang == WallGrapControl.WallProperty_WanGou.箍筋型)
            {
                LineEnd1 = wall.SPoint + v1 * Wall.BF2;
                LineEnd2 = wall.EPoint - v1 * Wall.BF2;
                if (wall.Width >= 100)
                {
                    jj = jbs[0];
                    GetSL(ref jj);
                    var mv = v2 * (wall.Width + 350);
                    var sl1 = SteelLine.CreateStirrup(jj, LineEnd1 - mv, LineEnd2 - mv, wall.Width - (uint)(Wall.BF2 * 2));
                    if (sl1 != null) wall.AddSteelLine(sl1);
                }
                return;
            }
            // The +v2 bar runs 20 inside the face, which lies at half the width.
            Point2d SP = LineEnd1 + v2 * (qw - 20);
            Point2d EP = LineEnd2 + v2 * (qw - 20);
            // qs, three text heights, is the extra offset applied to each horizontal bar after it
            // is built.
            double qs = wall.TextHeight * 3;
            SL_2JB_2ZJ_JJ j;
            SteelLine s;
            // Only when there are three or more specs is jbs[1] drawn as the tie, offset by 2.3·qs
            // and labelled 拉筋.
            if (jbs.Length > 2)
            {
                j = jbs[1];
                GetSL(ref j);
                s = new SteelLine(j, LineEnd1 + v2 * qs * 2.3, LineEnd2 + v2 * qs * 2.3,0.5);
                s.BZstring = "拉筋：" + s.BZstring;
                wall.AddSteelLine(s);
            }
            j = jbs[0];
            GetSL(ref j);
            // The hook length comes from Wall.GetWg for the bar's ZJ1; zero means no hook at that
            // end.
            int bg = Math.Abs(Wall.GetWg(j.ZJ1));
            int bg1 = bg;
            // FindWg gives -1 when the probe segment of the hook crosses a selected line (or in 对向
            // mode) and 1 otherwise, which is then times rd; e.g. a hook of 150 with no crossing
            // and rd 1 gives bg 150 and an end flagged true.
            if (bg > 0)
            {
                bg *= FindWg(sls, new SegmentLine2d(SP, SP + v2 * bg)) * rd;
            }
            if (bg1 > 0)
            {
                bg1 *= FindWg(sls, new SegmentLine2d(EP, EP + v2 * bg1)) * rd;
            }
            s = new SteelLine(j, SP, EP, 0.5);
            if (Math.Abs(bg) > 0)
            {
                s.LEnd = new SteelEnd_1(Math.Abs(bg), 90, bg > 0);
            }
            if (Math.Abs(bg1) > 0)
            {
                s.REnd = new SteelEnd_1(Math.Abs(bg1), 90, bg1 > 0);
            }
            s.StartPoint += v2 * qs;
            s.EndPoint += v2 * qs;
            if (jbs.Length > 1)
            {
                s.BZstring = "水平筋：" + s.BZstring;
            }
            wall.AddSteelLine(s);
            SP = LineEnd1 - v2 * (qw - 20);
            EP = LineEnd2 - v2 * (qw - 20);
            // The −v2 bar uses jbs[2] with three specs, jbs[1] with two, and keeps jbs[0] with
            // one.
            if (jbs.Length > 1)
            {
                j = jbs.Length > 2 ? jbs[2] : jbs[1];
            }
            GetSL(ref j);
            bg = bg1 = Math.Abs(Wall.GetWg(j.ZJ1));
            if (bg > 0)
            {
                bg *= FindWg(sls, new SegmentLine2d(SP, SP - v2 * bg)) * rd;
            }
            if (bg1 > 0)
            {
                bg1 *= FindWg(sls, new SegmentLine2d(EP, EP - v2 * bg1)) * rd;
            }
            s = new SteelLine(j, SP, EP, 0.5);
            if (Math.Abs(bg) > 0)
            {
                // The flag test here is bg < 0, the mirror of the +v2 side, because the probe
                // points the other way.
                s.LEnd = new SteelEnd_1(Math.Abs(bg), 90, bg < 0);
            }
            if (Math.Abs(bg1) > 0)
            {
                s.REnd = new SteelEnd_1(Math.Abs(bg1), 90, bg1 < 0);
            }
            s.StartPoint -= v2 * qs;
            s.EndPoint -= v2 * qs;
            if (jbs.Length > 1)
            {
                s.BZstring = "水平筋：" + s.BZstring;
            }
            wall.AddSteelLine(s);
        }
        /// <summary>
        /// 寻找水平箍筋弯钩长度
        /// </summary>
        static int FindWg(List<SegmentLine2d> sls, SegmentLine2d l)
        {
            // Returns -1 in 对向 mode, when there are no selected lines, or when l crosses any of
            // them; otherwise it returns 1.
            if(Wall.Fang==WallGrapControl.WallProperty_WanGou.对向)return (-1);
            if (sls == null) return (-1);
            for (int i = 0; i < sls.Count; i++)
            {
                if (l.isIntersect(sls[i]) > 0) return (-1);
            }
            return (1);
        }
        /// <summary>
        /// Fills in SL only when it is missing: a positive SL is kept, a zero JJ gives 1, and
        /// otherwise the value comes from Utility.GetSL on Height minus 100 and JJ.
        /// </summary>
        static void GetSL(ref SL_2JB_2ZJ_JJ jj)
        {
            if (jj.SL > 0) return;
            if (jj.JJ == 0)
            {
                jj.SL = 1;
                return;
            }
            int i = (int)Wall.Height - 100;//层高
            jj.SL = Convert.ToUInt32(Utility.GetSL(i, (int)jj.JJ, 0.3));
        }
        /// <summary>
        /// Finds a pair of lines parallel to l whose spacing equals qw and that lie on either side
        /// of the reference line sl, and returns their centerline.
        /// </summary>
        static Line2d? GetWall(SegmentLine2d l, List<SegmentLine2d> ls, int f, int qw, Line2d sl, Point2d MP)
        {
            Vector2d v = l.Vector().Normal();
            Vector2d v2 = v.Rotate90();
            Point2d sp = l.StartPoint + v * (v * (MP - l.StartPoint));
            Line2d nl = new Line2d(sp, v2);
            Point2d p = nl.IntersectPoint(sl);
            // tt is the signed offset, across l, of the point where the reference line meets the
            // normal through MP's projection.
            double tt = v2 * (p - sp);
            // ss starts with 0, which is l's own offset, and then takes the offsets of the later
            // lines that are parallel to l.
            List<double> ss = new List<double>() { 0 };
            for (int i = f; i < ls.Count; i++)
            {
                if (l.isParallel(ls[i], 10))
                {
                    ss.Add(v2 * (ls[i].StartPoint - sp));
                }
            }
            // Offsets within 2 of each other count as one.
            List<double> dss = Overt.Distinct(ss, (a, b) => Math.Abs(a - b) < 2);
            if (dss == null || dss.Count < 2)
            {
                return null;
            }
            for (int i = 0; i < dss.Count - 1; i++)
            {
                for (int j = i + 1; j < dss.Count; j++)
                {
                    // A pair qualifies when its spacing matches qw within 2 and tt lies between
                    // the two offsets; e.g. qw 200 with offsets 0 and 200 and tt 50 gives a
                    // centerline at offset 100.
                    if (Math.Abs(Math.Abs(dss[i] - dss[j]) - qw) < 2)
                    {
                        if ((dss[i] >= tt && dss[j] <= tt) || (dss[i] <= tt && dss[j] >= tt))
                        {
                            tt = dss[i] + (dss[j] - dss[i]) / 2;
                            // The result is a point on the centerline with l's unit direction v,
                            // ready for FindInWall to project onto.
                            nl.Point += v2 * tt; nl.Vector = v;
                            return (nl);
                        }
                    }
                }
            }
            return (null);
        }
        /// <summary>
        /// 选择两点间当前图层的所有直线
        /// </summary>
        /// <param name="t"></param>
        /// <returns></returns>
        static List<SegmentLine2d> SeleLine(Editor t, Point2d sp, Point2d ep, int qw)
        {
            Vector2d v = ep - sp;
            Vector2d v1 = v.Normal(), v2 = v1.Rotate90();
            // The search box covers the segment sp–ep widened by qw on both sides.
            Point2d[] ps = new Point2d[] { sp + v2 * (qw), sp - v2 * (qw), ep + v2 * (qw), ep - v2 * (qw) };
            double minX = ps.Min(p => p.X), minY = ps.Min(p => p.Y);
            double maxX = ps.Max(p => p.X), maxY = ps.Max(p => p.Y);
            var ens = t.FindEntityAll(new Point3d(minX, minY, 0), new Point3d(maxX, maxY, 0),
                 false, (e) =>
                 {
                     return (e is Snow.ISegment2D || e is Snow.IPolyline2D);
                 });
            if (ens.Count == 0) return (null);
            List<SegmentLine2d> ls = new List<SegmentLine2d>();
            Action<SegmentLine2d> MS = (ll) =>
                { 
                    Vector2d vvv = ll.Vector();
                     var n = vvv.Normal();
                     // Only segments within 45° of sp→ep are kept, and then only if their length
                     // overlaps the span of sp and ep projected onto them; e.g. a segment 3000
                     // long with projections -500 and 1000 overlaps on [0,1000] and is kept.
                     if (Math.Abs(v1 * n) > 0.7071)//方向一致
                     {
                         double ms = n * (sp - ll.StartPoint), me = n * (ep - ll.StartPoint);
                         if (ms > me) { minX = ms; ms = me; me = minX; }
                         double fm = Math.Max(0, ms), fe = Math.Min(ll.Vector().Length(), me);
                         if (fm < fe) ls.Add(ll);
                     }
                };
            for (int i = 0; i < ens.Count; i++)
            {
                if (ens[i] is Snow.ISegment2D)
                {
                    Snow.ISegment2D l = (Snow.ISegment2D)ens[i];
                    MS(new SegmentLine2d(l.Start, l.End));
                }
                else if (ens[i] is Snow.IPolyline2D)
                {
                    Snow.IPolyline2D pl = (Snow.IPolyline2D)ens[i];
                    for (int j = 1; j < pl.Count; j++)
                    {
                        MS(new SegmentLine2d(pl[j - 1], pl[j]));
                    }
                    // A closed polyline also contributes its closing edge.
                    if (pl.Colsed)
                    {
                        MS(new SegmentLine2d(pl[pl.Count - 1], pl[0]));
                    }
                }
            }
            // An empty result is returned as null, the same as when nothing was found.
            if (ls.Count == 0) return (null);
            return (ls);
        }
    }
}
