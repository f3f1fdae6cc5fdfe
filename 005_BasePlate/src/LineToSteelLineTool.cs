/*
 * Turns user-picked straight segments into SteelLine entities. Draw takes the first remaining
 * segment, pulls out every parallel segment that KuaYue says crosses its midpoint, sorts that set
 * by offset and hands it to FenXI. FenXI splits the sorted set into runs whose start points and
 * end points each stay near one line, and AddE turns each run into one SteelLine. AddE reads the
 * static fields, so they must hold their values before Draw runs; JBZJ is dereferenced without a
 * null check.
 */
using Grand;
using Snow;
using System;
using System.Collections.Generic;
using System.Linq;

namespace BasePlate
{
    static class LineToSteelLineTool
    {
        /// <summary>
        /// When set, it is called once per created SteelLine to supply its NumString.
        /// </summary>
        internal static Func<string> GetHao = null;
        internal static JointType Joint = JointType.Daje;
        internal static string JointText = "";
        internal static int YuanCai = 9000;
        /// <summary>
        /// The same LEnd and REnd values are assigned to every SteelLine this tool creates.
        /// </summary>
        internal static SteelEnd LEnd = null;
        internal static SteelEnd REnd = null;
        internal static JB_ZJ JBZJ = null;
        /// <summary>
        /// BF1 moves each steel's start forward along the segment direction and BF2 pulls its end
        /// back; for a 1000-long segment with BF1 = 50 and BF2 = 30 the steel runs from 50 to 970.
        /// </summary>
        internal static int BF1;
        internal static int BF2;

        internal static void SetValue(JointType jt,string jext,int yc)
        {
          Joint = jt;
          YuanCai = yc;
          JointText = jext;

        }

        internal static void Draw(Editor t)
        {
            // Only ISegment2D entities can be picked, and mLine relies on that to read start and
            // end points.
            PromptEntitySResult entitiesResult = t.SelectEntityS("选择MV线", e => e is ISegment2D);
            if (entitiesResult.Status != PromptStatus.OK) return;
            List<Entity> Steels = new List<Entity>();
            List< mLine> Lines =  entitiesResult.Value.Select(e => new mLine(e)).ToList();
            // Each pass removes lx and its matches, so every segment joins exactly one group and
            // the loop ends.
            while (Lines.Count > 0) {
                mLine lx = Lines[0];
                Lines.RemoveAt(0);
                // KuaYue may reverse a crossing line's ends so that it runs the same way as
                // lx.
                List<mLine> SS = Lines.Where(d => lx.KuaYue(d)).ToList();
                foreach (mLine L in SS) {
                    Lines.Remove(L);
                }
                SS.Add(lx);
                // lx keeps Len 0 and each match gets its signed offset from lx, so offsets 150,
                // -200 and lx's 0 sort to -200, 0, 150.
                SS=SS.OrderBy(d => d.Len).ToList();
                FenXI(SS, Steels);
            }
           // All steels go into a single record, and no record is opened when nothing was
           // produced.
           if (Steels.Count == 0) return;
            t.StartRecord();
            t.AddEntitys(Steels);
            t.EndRecord();
        }


        /// <summary>
        /// 分析
        /// </summary>
        private static void FenXI(List<mLine>SS, List<Entity> Steels) {
            // Ms is the current run and st counts the seed lines it still needs. P1 and P2 are the
            // first line's ends, and V1 and V2 are unit normals to the start-point and end-point
            // directions of the run.
            List<mLine> Ms = new List<mLine>();
            int st = 2;
            Point2d P1=default(Point2d), P2 = default(Point2d);
            Vector2d  V1= default(Vector2d), V2 = default(Vector2d);
            for (int i = 0; i < SS.Count; i++) {
                if (st > 0) {
                    if (st == 2) {
                        Ms.Add(SS[i]);
                        P1 = SS[i].SP;
                        P2 = SS[i].EP;
                    }
                    else if (st == 1) {
                        Ms.Add(SS[i]);
                       
                     // V1 is perpendicular to the line through the first and second start points,
                     // so V1 * (point - P1) is how far a later start lies off it; V2 does the same
                     // for end points.
                     Vector2d g= (SS[i].SP - Ms[0].SP).Normal();
                       V1 = g.Rotate90();
                        Vector2d h = (SS[i].EP - Ms[0].EP).Normal();
                        V2 = h.Rotate90();
                       
                    }
                    st--;
                    // The line is consumed and i steps back, so the next line is read at the same
                    // index.
                    SS.RemoveAt(i--);
                }
                else {
                    double l1 = V1 * (SS[i].SP - P1);
                    double l2 = V2 * (SS[i].EP - P2);
                    // A start or end more than 10 off ends the run, and i-- rereads this line as
                    // the first seed of a new run. Starts (0,0), (0,100) and (0,200) stay
                    // together, while a start at (20,300) is 20 off.
                    if (Math.Abs(l1) > 10 || Math.Abs(l2) > 10) {
                         AddE(Ms, Steels);
                        Ms = new List<mLine>();
                        st = 2;
                      
                        i--;
                        continue;
                    }
                    // The directions are re-measured from the run's first line to the newest one.
                    Vector2d a = (SS[i].SP - Ms[0].SP).Normal();
                    V1 = a.Rotate90();
                    Vector2d b = (SS[i].EP - Ms[0].EP).Normal();
                    V2 = b.Rotate90();
                    Ms.Add(SS[i]);
                    SS.RemoveAt(i--);
                }
            }
            if (Ms.Count > 0) {
                AddE(Ms, Steels);
            }
        }


        /// <summary>
        /// With one segment the steel lies along it. With several it passes through the midpoints
        /// of the first and last segments' starts and ends, and SetCustomLen gets their lengths.
        /// </summary>
        private static void AddE(List<mLine> SS, List<Entity> Steels) {
            if (SS.Count == 0) return;
            SL_2JB_2ZJ he = new SL_2JB_2ZJ(SS.Count, (JB)JBZJ.JB, (ZJ)(float)JBZJ.ZJ, 0, 0);
            SteelLine jj=null;
            if (SS.Count == 1) {
               jj = new SteelLine(he, SS[0].SP+SS[0].N*BF1, SS[0].EP - SS[0].N * BF2, 0.5);
            }
            else {
                Point2d SP = new SegmentLine2d(SS[0].SP, SS.Last().SP).MidPoint+ SS[0].N* BF1;
                Point2d EP = new SegmentLine2d(SS[0].EP, SS.Last().EP).MidPoint- SS[0].N * BF2;
                 jj = new SteelLine(he, SP, EP, 0.5);
                jj.SetCustomLen(SS[0].Length, SS.Last().Length);
            }
            if (GetHao != null) {
                jj.NumString= GetHao();
            }
            jj.LEnd = LEnd;
            jj.REnd = REnd;
            
            jj.BZstring = "";
            jj.YuanCai = YuanCai;
            jj.JeTouJiShuan(Joint, JointText);
            Steels.Add(jj);
        }





        private class mLine {
            public Entity Line;
            public Point2d SP, EP, MP, IP;
            public Vector2d N;
            public double Len;

            public mLine(Entity Lx) {
                if (Lx is ISegment2D) {
                    ISegment2D l2 = Lx as ISegment2D;
                    
                        SP = l2.Start; EP = l2.End;
                    
                }
            Line = Lx;
                N = (EP - SP).Normal();
                IP = MP = new SegmentLine2d(SP, EP).MidPoint;
            }

            public bool PinXing(mLine k) {
                return new SegmentLine2d(SP, EP).isParallel(new SegmentLine2d(k.SP, k.EP), 10);
            }
            /// <summary>
            /// Requires parallelism within 10 and opposite signs of X % (end - MP) for lx's two
            /// ends. c is the fraction along lx where that value reaches zero (a = 3, b = -1 gives
            /// 0.75), IP is that point, and Len is its offset from MP along X.
            /// </summary>
            public bool KuaYue(mLine lx) {
                 if (!PinXing(lx)) return false;
                Vector2d X = N.Rotate90();
                double a = X % (lx.SP - MP);
                double b = X % (lx.EP - MP);
                if (a > 0 && b < 0 || a < 0 && b > 0) {
                    double c = a / (a - b);
                    lx.IP = lx.SP + (lx.EP - lx.SP) * c;
                    lx.Len = X * (lx.IP - MP); 

                    // A match pointing the other way is reversed in place, so FenXI can compare
                    // start with start and end with end.
                    if (lx.N * N < 0) {
                        Point2d p = lx.SP;
                        lx.SP = lx.EP;
                        lx.EP = p;
                        lx.N = lx.N.R();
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
