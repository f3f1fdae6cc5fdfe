/*
 * Draws a grid of FaBanLine entities inside an outline the user picks. FaBanBox collects the
 * outline's vertices with a rubber-band jig. RMouseDown then builds a Polygon and measures the
 * outline's extent along its first edge and along the perpendicular. It steps row lines across in
 * both directions, and the polygon clips each row into pieces. Row spacing, JB_ZJ choice, overrun
 * and end types come from the static fields, which the static constructor seeds and SetValue
 * replaces. All entities from one outline are added inside a single StartRecord/EndRecord pair.
 */
using System;
using System.Collections.Generic;
using Snow;
using Grand;
using System.Runtime.CompilerServices;
using EControls.Simple;
using System.Windows.Forms;

namespace BasePlate
{
    static partial class DrawFaBanBoxTool
    {

        partial class FaBanBoxJig : DrawJig
        {
            /// <summary>
            /// Vertex snapshot shown by the jig; its last slot is reserved for the cursor position.
            /// </summary>
            internal Point2d[] Pts;

            [MethodImplAttribute(MethodImplOptions.NoInlining)]
            public override void WorldDraw(Point3d pt, Geometry g)
            {
                g.SetColor(System.Drawing.Color.Red);

                // Overwriting the last slot on each redraw makes the final segment follow the
                // cursor. FaBanBox passes a ToArray copy, so this never changes its Points list.
                Pts[Pts.Length - 1] = pt.To2d();
                g.DrawPolyline(Pts, 20, false);
            }

        }

        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        static DrawFaBanBoxTool()
        {
            // Defaults used until SetValue runs: both directions start from the same JB_2ZJ_JJ
            // arguments, BF is 50, and neither end type is set.
            XJB = new JB_2ZJ_JJ("", 0, 0, 0, 24, 0, "");
            YJB = new JB_2ZJ_JJ("", 0, 0, 0, 24, 0, "");
            LEnd = null;
            REnd = null;
            BF = 50;

        }



        /// <summary>
        /// Settings shared by FaBanBox and RMouseDown. XJB and YJB supply the row spacing JJ and
        /// the JB_ZJ values for the two directions. BF is the Polygon argument and also each row
        /// line's overrun past the measured extent. LEnd and REnd are given to every created line.
        /// </summary>
        static JB_2ZJ_JJ XJB;
        static JB_2ZJ_JJ YJB;
        static int BF;
        static SteelEnd LEnd;
        static SteelEnd REnd;



        [MethodImplAttribute(MethodImplOptions.NoInlining)]

        internal static void SetValue(JB_2ZJ_JJ XJ,JB_2ZJ_JJ YJ, SteelEnd Lend,SteelEnd Rend,int bf) {
            XJB = XJ;
            YJB = YJ;
            LEnd = Lend;
            REnd = Rend;
            BF = bf;

        }



        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        internal static void FaBanBox(Editor t)
        {



            PromptPointResult sp = t.GetPoint("\n画线起点:");
            if (sp.Status != PromptStatus.OK) return;
            // The record opens only after the first point is accepted, so every exit below this
            // line closes it.
            t.StartRecord();

            Point3d pt = sp.Value;
            // The list always ends with a slot mirroring the moving point. Each accepted click
            // fixes that slot and appends a new one, so after k clicks Count is k+2.
            List<Point2d> Points = new List<Point2d>() { pt.To2d(), pt.To2d() };
            while (true)
            {
                PromptPointResult ep = t.GetPoint("\n画线下一点:", new FaBanBoxJig(pt.To2d(), Points.ToArray()));
                // Cancel discards the whole outline; any other non-OK status ends input and keeps
                // the clicked points.
                if (ep.Status == PromptStatus.Cancel) { t.EndRecord(); return; }
                if (ep.Status != PromptStatus.OK) break;
                pt = ep.Value;
                Points[Points.Count - 1] = pt.To2d();
                Points.Add(pt.To2d());
            }


            // With fewer than two clicks after the start there are fewer than three vertices, so
            // nothing is drawn (start plus one click gives Count 3). Otherwise the trailing
            // duplicate slot is dropped.
            if (Points.Count < 4) { t.EndRecord(); return; }
            Points.RemoveAt(Points.Count - 1);
            List<Entity> es = new List<Entity>();

            RMouseDown(Points, es);
            t.AddEntitys(es);
            t.EndRecord();


        }



        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        static void RMouseDown(List<Point2d> pts, List<Entity> es)
        {


            Polygon ply = new Polygon(pts.ToArray(), BF);

            // A degenerate outline with no lines, or two or fewer, produces no entities.
            if (ply.Lines != null && ply.LineCount > 2)
            {




                Point2d p1 = default(Point2d), p2 = default(Point2d), p3 = default(Point2d), p4 = default(Point2d);
                // The first edge gives the direction. ProjectionPoint fills p1 and p2 and returns
                // d, which the code uses as the outline's span along n.
                Line2d lk = new Line2d(ply.GetLine(0));
                double d = Calculation.ProjectionPoint(pts, lk, ref p1, ref p2);
                Vector2d n = (p2 - p1).Normal();

                // A copy rotated by 90 degrees gives the perpendicular direction tm, with span d2
                // running from p3 to p4.
                lk.Vector = lk.Vector.Rotate90();
                double d2 = Calculation.ProjectionPoint(pts, lk, ref p3, ref p4);
                Vector2d tm = (p4 - p3).Normal();



                // Re-anchors p1 so it keeps its position along n but takes p3's position across.
                // From this common corner, p1–p2 runs d along n and p3–p4 runs d2 along tm.
                double l2 = n * (p3 - p1);
                p1 = p3 - n * l2;
                p2 = p1 + n * d;
                p3 = p1;
                p4 = p3 + tm * d2;

                // The first rows sit 75 in from the corner edges. Each end is pushed BF beyond the
                // extent, so the polygon clipping decides where a row stops. d2 loses the 75
                // already used.
                p1 += tm * 75;
                p2 += tm * 75;
                p3 += n * 75;
                p4 += n * 75;

                p1 -= n * BF;
                p2 += n * BF;
                p3 -= tm * BF;
                p4 += tm * BF;
                d2 -= 75;

                bool fa = false;

                // Turns clipped pieces into FaBanLines. When is2ZJ is set, fa alternates JBZJ1 and
                // JBZJ2 from row to row. A row that clips to nothing returns before fa flips, so
                // it doesn't disturb the alternation.
                Action<List<SegmentLine2d>, bool> ac = (LS, isX) =>
                {
                    if (LS.Count == 0) return;
                    foreach (SegmentLine2d sl in LS)
                    {

                        if (isX)
                        {
                            JB_ZJ zj = (XJB.is2ZJ && fa) ? XJB.JBZJ2 : XJB.JBZJ1;
                            DbLine f1 = new FaBanLine(sl.StartPoint, sl.EndPoint, "prog-凡班线框-横向", zj, LEnd, REnd);
                            es.Add(f1);
                        }
                        else
                        {
                            JB_ZJ zj = (YJB.is2ZJ && fa) ? YJB.JBZJ2 : YJB.JBZJ1;
                            DbLine f1 = new FaBanLine(sl.StartPoint, sl.EndPoint, "prog-凡班线框-竖向", zj, LEnd, REnd);
                            es.Add(f1);
                        }

                    }

                    fa = !fa;

                };





                //横向板
                while (d2 > 0)
                {


                    ac(ply.Division(new SegmentLine2d(p1, p2), 2), true);
                    p1 += tm * XJB.JJ;
                    p2 += tm * XJB.JJ;
                    // Last-row rule, e.g. span 1000 and JJ 400: rows go at 75, 475 and 875 and 125
                    // remains. 125/400 > 0.3 and 125 > 105, so a last row goes at 875+125-75 =
                    // 925, 75 short of the far edge. A remainder failing either test adds no row.
                    if (d2 <= XJB.JJ)
                    {
                        if (d2 / XJB.JJ > 0.3 && d2 > 105)
                        {
                            p1 += tm * (d2 - 75 - XJB.JJ);
                            p2 += tm * (d2 - 75 - XJB.JJ);
                            ac(ply.Division(new SegmentLine2d(p1, p2), 2), true);
                        }
                        break;
                    }

                    d2 -= XJB.JJ;
                }


                //竖向板

                fa = false;
                // The vertical pass restarts the alternation at JBZJ1 and drops the same first 75
                // from d.
                d -= 75;

                while (d > 0)
                {

                    ac(ply.Division(new SegmentLine2d(p3, p4), 2), false);
                    p3 += n * YJB.JJ;
                    p4 += n * YJB.JJ;
                    // Same last-row rule as the horizontal pass, using YJB.JJ and d.
                    if (d <= YJB.JJ)
                    {
                        if (d / YJB.JJ > 0.3 && d > 105)
                        {

                            p3 += n * (d - 75 - YJB.JJ);
                            p4 += n * (d - 75 - YJB.JJ);
                            ac(ply.Division(new SegmentLine2d(p3, p4), 2), false);
                        }
                        break;
                    }

                    d -= YJB.JJ;
                }


            }













        }
    }
}
