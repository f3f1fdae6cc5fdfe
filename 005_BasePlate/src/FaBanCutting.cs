/*
 * Cuts existing FaBanLine entities with a picked line, polyline or rectangle. Each Cutting_ entry
 * collects points from the editor and hands them to Culi_Line or Culi_Polygon. These find
 * FaBanLines in the pick's bounding box, add replacement pieces whose cut ends take the End type,
 * and remove the lines they split. BF and End are shared statics set by SetValue. SetValue stores
 * the gap negated, while the static constructor starts BF at a positive 50; the sign changes how
 * both cutters place cut ends.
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
    static class FaBanCutting
    {

        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        static FaBanCutting()
        {
            End = null;
            BF = 50;
        }

        [MethodImplAttribute(MethodImplOptions.NoInlining)]

        internal static void SetValue(SteelEnd end, int bf) {
            End = end;
            // Stored negated: SetValue(e, 50) gives BF = -50. This activates the BF < 0 branch in
            // Culi_Polygon and reverses the offset direction in Culi_Line.
            BF = -bf;

        }



        static int BF;
        static SteelEnd End;


        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        internal static void Cutting_Line(Editor t)
        {



            PromptPointResult sp = t.GetPoint("\n剪切线起点:");
            if (sp.Status != PromptStatus.OK) return;

            PromptPointResult ep = t.GetPoint("\n剪切线终点:",sp.Value);
            if (ep.Status != PromptStatus.OK) return;
            // Picks less than 10 units apart are ignored, so the cut always has a usable
            // direction.
            if ((sp.Value - ep.Value).Length() < 10) return;
            Culi_Line(t, sp.Value.To2d(), ep.Value.To2d());

        }

        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        internal static void Cutting_Polyline(Editor t)
        {
            PromptPointResult sp = t.GetPoint("\n多段线剪切第一点:"); 
            if (sp.Status != PromptStatus.OK) return;

            t.StartRecord();
            Point2d p2 = sp.Value.To2d();
            // Seeded with the start point twice; each accepted point is appended, and the same
            // list is handed to the jig.
            List<Point2d> List = new List<Point2d>() { p2, p2 };
            while (true)
            {
                PromptPointResult ep = t.GetPoint("\n剪切线下一点:", new Polyline2DJig(p2, List, System.Drawing.Color.Red, 10));
                // Cancel discards the cut; any other non-OK status finishes input.
                if (ep.Status == PromptStatus.Cancel) { t.EndRecord(); return; }
                if (ep.Status != PromptStatus.OK) break;
                p2 = ep.Value.To2d();
                List.Add(p2);
            }

            // Requires at least one accepted point beyond the start. The last entry is dropped
            // before the polygon is built with BF.
            if (List.Count > 2)
            {
                List.RemoveAt(List.Count - 1);
                Culi_Polygon(t, new Polygon(List, BF));
            }
            t.EndRecord();
        }


        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        internal static void Cutting_Rectang(Editor t)
        {
            PromptPointResult sp = t.GetPoint("\n矩形剪切第一点:");
            if (sp.Status != PromptStatus.OK) return;
            PromptPointResult ep = t.GetPoint("\n矩形剪切下一点:", new Rectang2DJig(sp.Value.To2d(), System.Drawing.Color.White, 1));
            if (ep.Status != PromptStatus.OK) return;
            Bound2d bd = new Bound2d(sp.Value.To2d(), ep.Value.To2d());
            // A rectangle of 10 or less on either side is ignored and opens no record.
            // Culi_Polygon opens its own record inside this one.
            if (bd.Width > 10 && bd.Height > 10)
            {
                t.StartRecord();
                Point2d[] pts = new Point2d[] {
                    new Point2d(bd.X1,bd.Y1),
                    new Point2d(bd.X2,bd.Y1),
                    new Point2d(bd.X2,bd.Y2),
                    new Point2d(bd.X1,bd.Y2)
                };

                Culi_Polygon(t, new Polygon(pts, BF));
                t.EndRecord();


            }
        }




        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        static void Culi_Line(Editor t, Point2d sp, Point2d ep)
        {
            SegmentLine2d lk = new SegmentLine2d(sp, ep);
            // The search box is the segment's bounding box widened to at least 10 on each axis
            // about its centre. For example, a cut from (100,0) to (100,500) searches X from 95 to
            // 105.
            Point2d p1 = new Point2d(Math.Min(sp.X, ep.X), Math.Min(sp.Y, ep.Y));
            Point2d p2 = new Point2d(Math.Max(sp.X, ep.X), Math.Max(sp.Y, ep.Y));
            Vector2d vc = p2 - p1;
            if (vc.X < 10)
            {
                double t1 = p1.X + (p2.X - p1.X) / 2;
                p1.X = t1 - 5;
                p2.X = t1 + 5;
            }
            if (vc.Y < 10)
            {
                double t1 = p1.Y + (p2.Y - p1.Y) / 2;
                p1.Y = t1 - 5;
                p2.Y = t1 + 5;
            }




            List<Entity> ls = t.FindEntityAll(p1.To3d(), p2.To3d(), false, (e) => e is FaBanLine);
            if (ls.Count == 0) return;

            List<Entity> dels = new List<Entity>();

            // The record opens only once at least one candidate line is found.
            t.StartRecord();

            for (int i = 0; i < ls.Count; i++)
            {
                FaBanLine f = ls[i] as FaBanLine;
                // sp and ep are reused for each found line; lk was built from the cut points
                // beforehand, so it is unaffected.
                sp = f.StartPoint().To2d();
                ep = f.EndPoint().To2d();
                SegmentLine2d lk2 = new SegmentLine2d(sp, ep);
                // Lines parallel to the cut, within the given tolerance, cannot be split and are
                // left unchanged.
                if (lk.isParallel(lk2, 10)) continue;
                Point2d[] pts = lk.IntersectPoint(lk2);
                if (pts != null)
                {
                    p1 = pts[0];
                    // n is the found line's unit direction. The piece before the crossing ends at
                    // p1 - n*BF and the piece after starts at p1 + n*BF. A positive BF leaves a
                    // gap of 2*BF; after SetValue(e, 50), BF is -50 and the pieces overlap by 100
                    // around the crossing.
                    Vector2d n = (ep - sp).Normal();

                    p2 = p1 - n * BF;
                    Vector2d vc1 =  p2 - sp;
                    // Pieces with a squared length of 1000 or less (about 31.6 units) are not
                    // recreated, but the original is removed anyway.
                    if (vc1.LengthSqrd() > 1000)
                    {
                        // The cut end gets End and the far end keeps the original's end type.
                        FaBanLine f1 = new FaBanLine(sp, p2, f.Layer, f.JB, f.LEnd, End);
                        t.AddEntity(f1, false);
                    }


                    p2 = p1 + n * BF;
                    if ((p2 - ep).LengthSqrd() > 1000)
                    {
                        FaBanLine f2 = new FaBanLine(p2, ep, f.Layer, f.JB, End, f.REnd);
                        t.AddEntity(f2, false);
                    }


                    dels.Add(ls[i]);
                }
            }

            t.Remove(dels);

            t.EndRecord();

        }




        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        static void Culi_Polygon(Editor t, Polygon ply)
        {
            // Candidates are the FaBanLines inside the polygon's bounding box.
            List<Entity> ls = t.FindEntityAll(ply.MinPoint.To3d(), ply.MaxPoint.To3d(), false, (e) => e is FaBanLine);
            if (ls.Count == 0) return;


            t.StartRecord();

            List<Entity> dels = new List<Entity>();


            for (int i = 0; i < ls.Count; i++)
            {


                FaBanLine f = ls[i] as FaBanLine;
                Polygon.Line li = new Polygon.Line(f.StartPoint().To2d(), f.EndPoint().To2d());
                // St and Et mark piece ends that the cut produced; those ends take End and may be
                // moved below.
                List<Polygon.Line> Lis = ply.Division(li, 0);
                if (Lis.Count == 0) continue;

                // A single piece with neither end flagged means the polygon didn't cut this line,
                // so the original stays.
                if (Lis.Count == 1)
                {
                    if (!Lis[0].St && !Lis[0].Et) continue;
                }



                foreach (Polygon.Line l in Lis)
                {

                    // Only when BF is negative, as after SetValue, each flagged end moves by BF
                    // times Vector: the start backward and the end forward, away from the other
                    // end.
                    if (BF < 0)
                    {
                        if (l.St) l.SP += l.Vector * BF;
                        if (l.Et) l.EP -= l.Vector * BF;
                    }
                    // Drops pieces whose direction disagrees with Vector, or whose squared length
                    // is below 10000 (shorter than 100).
                    if (l.Vector * (l.EP - l.SP) <= 0) continue;
                    if ((l.EP - l.SP).LengthSqrd() < 10000) continue;
                    FaBanLine f1 = new FaBanLine(l.SP, l.EP, f.Layer, f.JB, l.St ? End : f.LEnd, l.Et ? End : f.REnd);
                    t.AddEntity(f1, false);
                }




                // Every line that reaches this point is removed, even if none of its pieces
                // survived.
                dels.Add(ls[i]);
            }


            t.Remove(dels);

            t.EndRecord();
        }

    }
}
