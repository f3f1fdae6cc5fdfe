/*
 * Replaces picked FaBanLine segments with SteelLine entities, round after round, until the
 * selection prompt is not OK. Each round removes the picked lines and takes the first remaining
 * line lx. It collects lines with the same JB that KuaYue matches against lx, sorts them by offset
 * from lx and hands them to FenXI. FenXI emits one run through AddE and leaves any unused lines in
 * SS, and these go back into Lines. Removals and additions share one record, which is committed at
 * the end of each round.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;
using Grand;

namespace BasePlate {
    public static class ShenSteelLineTool {
        /// <summary>
        /// Joint, JointText and YuanCai are copied to every SteelLine made.
        /// </summary>
        public static JointType Joint = JointType.Daje;
        public static string JointText = "";
        public static int YuanCai = 9000;


        public static  void FaBanShenChenGangJin(object ob) {
            // The argument must be an Editor, or the cast throws.
            Editor t = (Editor)ob;
            while (true) {
                PromptEntitySResult entitiesResult = t.SelectEntityS("选择堵头板段线", e => e is FaBanLine);
                if (entitiesResult.Status != PromptStatus.OK) return;
                List<mLine> Lines = entitiesResult.Value.Select(e => new mLine((FaBanLine)e)).ToList();
                t.StartRecord();
                // The picked lines are removed inside the same record that receives the new
                // steels.
                t.Remove(entitiesResult.Value);
                while (Lines.Count > 0) {
                    mLine lx = Lines[0];
                    Lines.RemoveAt(0);
                    // lx is the reference, so its offset is 0 in the sort below.
                    lx.Len = 0;
                    // KuaYue is called on each other line with lx as the argument. It may reverse
                    // the other line's ends, and it sets the other line's Len to its offset from lx.
                    List<mLine> SS = Lines.Where(d => d.KuaYue(lx)).ToList();
                    foreach (mLine L in SS) {
                        Lines.Remove(L);
                    }
                    SS.Add(lx);
                    SS = SS.OrderBy(d => d.Len).ToList();
                    FenXI(t, SS);
                    // Lines that FenXI did not use are sent back for another pass. Each pass emits
                    // at least one line, so the loop ends.
                    if (SS.Count > 0) {
                        Lines.AddRange(SS);
                    }
                }
                t.EndRecord();
                t.ClearSeleEntityS();
                t.Created(null);
                t.Draw();
                t.Commit();

            }
        }


        private static void FenXI(Editor t, List<mLine> SS) {
            // With fewer than three lines, AddE makes one steel per line.
            if (SS.Count < 3) {
                AddE(t, SS);
                SS.Clear();
                return;
            }
            List<mLine> Ms = new List<mLine>();
            int st = 2;
            Point2d P1 = default(Point2d);
            Point2d P2 = default(Point2d);
            Vector2d V1 = default(Vector2d);
            Vector2d V2 = default(Vector2d);
            double l1, l2;
            for (int i = 0; i < SS.Count; i++) {
                if (st > 0) {
                    if (st == 2) {
                        Ms.Add(SS[i]);
                        P1 = SS[i].SP;
                        P2 = SS[i].EP;
                    }
                    else if (st == 1) {
                        Ms.Add(SS[i]);

                        // The first two lines seed the run. V1 and V2 become normals to the lines
                        // through their start points and through their end points, and later lines
                        // are measured against them.
                        Vector2d g = (SS[i].SP - P1).Normal();
                        V1 = g.Rotate90();
                        Vector2d h = (SS[i].EP - P2).Normal();
                        V2 = h.Rotate90();
                    }
                    st--;
                    SS.RemoveAt(i);
                    i--;
                }
                else {
                    l1 = V1 * (SS[i].SP - P1);
                    l2 = V2 * (SS[i].EP - P2);
                    // A break ends FenXI: the run so far is emitted and the remaining lines stay
                    // in SS for the caller to regroup. A two-line run keeps only its first line
                    // and puts the second back at the front of SS. For sorted A, B, C with C off
                    // by more than 10, A is emitted alone and B, C remain.
                    if (Math.Abs(l1) > 10 || Math.Abs(l2) > 10) {
                        if (Ms.Count == 2) {
                            SS.Insert(0, Ms[1]);
                            Ms.RemoveAt(1);
                        }
                        AddE(t, Ms);
                        return;
                    }
                    Vector2d a = (SS[i].SP - Ms[0].SP).Normal();
                    V1 = a.Rotate90();
                    Vector2d b = (SS[i].EP - Ms[0].EP).Normal();
                    V2 = b.Rotate90();
                    Ms.Add(SS[i]);
                    SS.RemoveAt(i);
                    i--;
                }

            }
            if (Ms.Count > 0) {
                AddE(t, Ms);
            }
        }


        private static void AddE(Editor t, List<mLine> SS) {
            if (SS.Count == 0) return;
            // JB and ZJ come from the first line's JB, and the count is the run size.
            SL_2JB_2ZJ he = new SL_2JB_2ZJ(SS.Count, (JB)SS[0].Line.JB.JB, (ZJ)(float)SS[0].Line.JB.ZJ, 0, 0);

            if (SS.Count == 1) {
                AddE(t, SS[0], new SteelLine(he, SS[0].SP, SS[0].EP, 0.5));
            }
            else if (SS.Count == 2) {
                // Two lines become two separate steels, each along its own line, sharing one
                // bundle whose SL is set to 1.
                he.SL = 1;
                AddE(t, SS[0], new SteelLine(he, SS[0].SP, SS[0].EP, 0.5));
                AddE(t, SS[1], new SteelLine(he, SS[1].SP, SS[1].EP, 0.5));
            }
            else {
                // Three or more lines become one steel through the midpoints of the first and last
                // lines' starts and ends. Only SS[0]'s ends and layer are used.
                Point2d SP = new SegmentLine2d(SS[0].SP, SS.Last().SP).MidPoint;
                Point2d EP = new SegmentLine2d(SS[0].EP, SS.Last().EP).MidPoint;
                SteelLine jj = new SteelLine(he, SP, EP, 0.5);
                jj.SetCustomLen(SS[0].Length, SS.Last().Length);
                AddE(t, SS[0], jj);
            }

        }


        /// <summary>
        /// Copies the source line's end settings and layer onto the steel: NumString takes the
        /// layer name and Layer gets a fixed prefix before it. The joint calculation then runs and
        /// the steel is added to the editor.
        /// </summary>
        private static void AddE(Editor t, mLine L, SteelLine jj) {
            jj.LEnd = L.Line.LEnd;
            jj.REnd = L.Line.REnd;
            jj.BZstring = "";
            jj.NumString = L.Line.Layer;
            jj.Layer = "钢筋" + L.Line.Layer;
            jj.YuanCai = YuanCai;
            jj.JeTouJiShuan(Joint, JointText);
            t.AddEntity(jj);
        }


        private class mLine {
            public FaBanLine Line;
            public Point2d SP, EP, MP,IP;
            public Vector2d N;
            public double Len;

            public mLine(FaBanLine L) {
                Line = L;
                SP = L.StartPoint().To2d();
                EP = L.EndPoint().To2d();
                N = (EP - SP).Normal();
                IP= MP = new SegmentLine2d(SP, EP).MidPoint;
            }

            public bool PinXing(mLine k) {
                return new SegmentLine2d(SP, EP).isParallel(new SegmentLine2d(k.SP, k.EP), 10);
            }
            /// <summary>
            /// Called on a candidate with the reference lx. It requires the same JB and parallelism
            /// within 10, then checks that lx's ends give opposite signs for X % (end - MP).
            /// </summary>
            public bool KuaYue(mLine lx) {
                if (Line.JB != lx.Line.JB) return false;
                if (!PinXing(lx)) return false;
                Vector2d X = N.Rotate90();
                double  a = X % (lx.SP - MP);
                double  b = X %( lx.EP - MP);
                if (a > 0 && b < 0 || a < 0 && b > 0) {
                    double  c= a / (a - b);
                     lx.IP = lx.SP + (lx.EP - lx.SP)*c;
                     // This line's Len is its start's distance from lx along lx's normal, measured
                     // before any reversal below.
                     Len = lx.N.Rotate90() * (SP - lx.SP);


                    // This line is reversed, not lx, so that this line runs the same way as lx.
                    if (lx.N * N < 0) {
                        Point2d p = SP;
                        SP = EP;
                        EP = p;
                        N = N.R();
                    }
                    return true;
                }
                return false;

            }



            public int Length {
                get {
                    return Utility.GetLen_1((EP - SP).Length());
                }
            }

        }


    }
}
