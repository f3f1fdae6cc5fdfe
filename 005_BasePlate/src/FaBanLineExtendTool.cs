/*
 * Lengthens FaBanLine entities that cross a picked fence line. Extend asks for the fence's two
 * points; at either prompt, a keyword reply is parsed by InputString into a new list of extension
 * lengths. Culi keeps the FaBanLines lying squarely across the fence and orders them along it.
 * YanShen lengthens each one at the end nearer the crossing. LONG and InText are statics, so
 * lengths typed in one call persist into later calls, and each fence's changes share one record.
 */
using System;
using System.Collections.Generic;
using Snow;
using Grand;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using EControls.Simple;
using System.Windows.Forms;

namespace BasePlate
{
    static class FaBanLineExtendTool
    {


        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        static FaBanLineExtendTool()
        {
            LONG = new int[] { 50 };
            InText = "50";
        }





        /// <summary>
        /// LONG holds the lengths applied in turn to successive lines; InText is their display form
        /// in the prompts.
        /// </summary>
        static int[] LONG;
        static String InText;


        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        internal static void Extend(Editor t)
        {

            Point2d[] pts = new Point2d[2];
            PromptPointResult sp;
            while (true)
            {
                sp = t.GetPoint("输入延伸尺寸 <" + InText + ">:");
                // A keyword reply updates the lengths and repeats the same prompt; any other
                // status leaves the loop.
                if (sp.Status != PromptStatus.Keyword) break;
                InputString(sp.StringResult);
            }
            if (sp.Status == PromptStatus.OK)
            {
                pts[0] = sp.Value.To2d();
            }
            else return;

            PromptPointResult ep;
            while (true)
            {
                ep = t.GetPoint("选择延伸范围 <" + InText + ">:", pts[0].To3d());
                if (ep.Status != PromptStatus.Keyword) break;
                InputString(ep.StringResult);
            }
            if (ep.Status == PromptStatus.OK)
            {
                pts[1] = ep.Value.To2d();
            }
            else return;

            t.StartRecord();
            Culi(t, pts[0], pts[1]);
            t.EndRecord();


        }




        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        static void InputString(String txt)
        {

            List<int> li = new List<int>();
            String xt = "";
            while (true)
            {
                // Extract takes txt by ref, so each pass consumes part of it; the loop stops at an
                // empty result.
                String st = Utility.Extract(ref txt, "B,", "L,");
                if (st == "") break;
                if (xt != "") xt += ".";
                xt += st;
                // Each piece is parsed with Text.Val and truncated to int, while the display joins
                // the raw pieces with ".". For example, pieces "50" and "80" give LONG {50,80} and
                // InText "50.80".
                li.Add((int)Text.Val(st));


            }



            // If nothing was parsed, the previous lengths stay in effect.
            if (li.Count == 0) return;
            LONG = li.ToArray();
            InText = xt;


        }


        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        static void Culi(Editor t, Point2d sp, Point2d ep)
        {

            if (LONG == null || LONG.Length == 0) return;


            SegmentLine2d lk =  new SegmentLine2d(sp, ep);
            Bound2d bd = new Bound2d(sp, ep);
            // A thin box is widened to 10 about the fence so axis-aligned fences still find lines.
            if (bd.Width < 10)
            {
                bd.X1 -= 5;
                bd.X2 += 5;
            }
            if (bd.Height < 10)
            {
                bd.Y1 -= 5;
                bd.Y2 += 5;
            }

            List<Entity> li = t.FindEntityAll(bd.Start.To3d(), bd.End.To3d(), false, (e) => e is FaBanLine);
            if (li.Count == 0) return;

            // n is the fence's unit direction; d1 and d2 are the line's end positions along it.
            Vector2d n = (ep - sp).Normal();
            li.RemoveAll((e) =>
            {
                FaBanLine f = e as FaBanLine;
                Point2d p1, p2;
                p1 = f.StartPoint().To2d();
                p2 = f.EndPoint().To2d();
                double d1 = n * (p1 - sp);
                double d2 = n * (p2 - sp);
                // Keeps only lines crossing nearly squarely, with ends no more than 10 apart along
                // the fence. For example, (0,0)-(0,1000) against a horizontal fence has d1 = d2
                // and stays. Lines the fence doesn't reach are removed next.
                if (Math.Abs(d2 - d1) > 10) return true;
                SegmentLine2d lk2 = new SegmentLine2d(p1, p2);
                return lk.isIntersect(lk2) == LineRange.Out;

            });

            if (li.Count == 0) return;
            // Sorts by start position along the fence, so lengths apply in order from the first
            // pick toward the second.
            li.Sort((t1, t2) =>
            {
                FaBanLine f1 = t1 as FaBanLine;
                FaBanLine f2 = t2 as FaBanLine;
                double d1 = n * (f1.StartPoint().To2d() - sp);
                double d2 = n * (f2.StartPoint().To2d() - sp);
                return d1.CompareTo(d2);
            });

            int j = 0;
          
            for (int i = 0; i < li.Count; i++)
            {

                FaBanLine f = li[i] as FaBanLine;
                Point2d p1, p2;
                p1 = f.StartPoint().To2d();
                p2 = f.EndPoint().To2d();
                SegmentLine2d lk2 = new SegmentLine2d(p1, p2);
                Point2d[] pts = lk.IntersectPoint(lk2);
                if (pts != null)
                {
                    // j advances only for lines with a crossing and wraps at the end, so LONG
                    // {50,80} gives 50, 80, 50 to the first three lines.
                    YanShen(t, f, pts[0], LONG[j]);
                    j++;
                    if (j > LONG.Length - 1) j = 0;
                }
            }

        }


        [MethodImplAttribute(MethodImplOptions.NoInlining)]
        static void YanShen(Editor t, FaBanLine f, Point2d pt, int V)
        {
            // A RevokeModify record for f is added before any endpoint changes.
            t.AddRecord(new RevokeModify(f));
            Point2d p1, p2;
            Vector2d vc;
            double l;
            p1 = f.StartPoint().To2d();
            p2 = f.EndPoint().To2d();
            vc = p2 - p1;
            l = vc.Length() / 2;
            vc = vc.Normal();
            // The crossing's half of the line picks the end. For line (0,0)-(1000,0), a crossing
            // at x=800 exceeds 500, so the end moves to (1000+V,0); a crossing at x=200 moves the
            // start to (-V,0).
            if (vc * (pt - p1) > l)
            {
                f.EndPoint((p2 + vc * V).To3d());

            }
            else
            {
                f.StartPoint((p1 - vc * V).To3d());

            }

            // Called after the endpoint change, on the modified line.
            f.Created();
        }


    }
}
