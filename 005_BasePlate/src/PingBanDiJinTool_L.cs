/*
 * Turns a selection of plan lines and labels into bottom steel bar lines for a slab bounded by
 * walls. SetValue must run first: it stores the settings, the number supplier and the default X
 * and Y spacings parsed from Setting.JJB in static fields that Draw and every helper read. Draw
 * asks for a selection. FenXi sorts it into long straight segments, polylines and spacing labels,
 * then groups the segments into two perpendicular families measured from one reference line, and
 * takes the spacings from a numbered label, from labels matched by orientation or wording, or from
 * the defaults. Six lines in each direction let the user mark a cut cell for an L-shaped layout
 * built by L_BanJig and FenXi_L; otherwise FenXi2, FenXi3 and FenXi4 place one bar each way. The
 * new bars and the consumed entities are committed together as one recorded edit.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;
using Grand;
using System.Drawing;

namespace BasePlate
{
    internal static class PingBanDiJinTool_L
    {
        /// <summary>
        /// Supplies the number string put on the bar lines; the rectangular path and FenXi_L each
        /// call it once per run, so all bars of one run share the same number.
        /// </summary>
        internal static Func<string> GetHao;
        internal static 板属性 Setting;

        /// <summary>
        /// Default spacings from SetValue; ZJ2 falls back to ZJ1 when Setting.JJB yields only one
        /// value.
        /// </summary>
        static JB_2ZJ_JJ? ZJ1, ZJ2;
        static FuHaoList FuHaoList;
        /// <summary>
        /// Spacings found through the numbered-label lookup in FenXi; cleared at the start of every
        /// Draw so an earlier run cannot carry over, and once set they stop any further labels from
        /// being read.
        /// </summary>
        static JB_2ZJ_JJ? ZJ_X_Fayi;
        static JB_2ZJ_JJ? ZJ_Y_Fayi;
        /// <summary>
        /// Parses both default spacings from a local copy of Setting.JJB; the copy is passed by ref
        /// to both Extract calls, true for X and then false for Y.
        /// </summary>
        internal static void SetValue(板属性 st, Func<string> f)
        {
            Setting = st;

            GetHao = f;

            string temp = Setting.JJB;
            ZJ1 = JB_2ZJ_JJ.Extract(ref temp, true);
            ZJ2 = JB_2ZJ_JJ.Extract(ref temp, false);

            if (!ZJ2.HasValue) ZJ2 = ZJ1;

            FuHaoList = st.底筋编号;
        }

        /// <summary>
        /// OS receives the bars to add and PolylineS the selected entities to delete; the drawing
        /// is changed only if FenXi produced at least one bar, and the add and remove sit between
        /// StartRecord and EndRecord so they form one edit.
        /// </summary>
        internal static void Draw(Snow.Editor t)
        {
            ZJ_X_Fayi = null;
            ZJ_Y_Fayi = null;
            // Without ZJ1 there is no spacing to fall back on, so the command ends before any
            // prompt.
            if (!ZJ1.HasValue) return;


            PromptEntitySResult SS = t.SelectEntityS("选择图框内一条直线、一段折线或标签", null);

            if (SS.Status != PromptStatus.OK) return;

            var OS = new List<Entity>();
            var PolylineS = new List<Entity>();

            FenXi(SS.Value, OS, PolylineS, t);

            if (OS.Count == 0) return;

            t.StartRecord();

            t.AddEntitys(OS);
            t.Remove(PolylineS);

            t.EndRecord();
        }

        /// <summary>
        /// 分析截面图并且生成钢筋
        /// </summary>
        private static void FenXi(Entity[] ES, List<Entity> OS, List<Entity> PolylineS, Snow.Editor tf)
        {

            // Segment tuples hold the start point, the direction, the signed position along the
            // reference line (0 until it is measured below) and the source entity.
            var EZS = new List<Tuple<Point2d, Vector2d, double, Entity>>();
            // Label tuples hold the text angle, the insertion point, the normalized spacing text
            // and the source entity.
            var TS = new List<Tuple<double, Point2d, string,Entity>>();

            foreach (var e in ES)
            {
                if (e is ISegment2D)
                {
                    ISegment2D s = (ISegment2D)e;


                    // Only segments longer than 200 count; comparing squared lengths avoids a
                    // square root, so a 150-unit tick is ignored while a 250-unit edge is kept.
                    if ((s.Start - s.End).LengthSqrd() > 200 * 200)
                    {
                        EZS.Add(new Tuple<Point2d, Vector2d, double,Entity>(s.Start, (s.End - s.Start).Normal(), 0,e));
                    }

                }
                else if (e is IPolyline2D)
                {
                    // Polylines are never analysed; they are collected only so they are deleted
                    // along with the new bars being added.
                    PolylineS.Add(e);
                }
                else if (e is IText)
                {
                    IText t = (IText)e;

                    // Labels are read only until a numbered label supplies both spacings; every
                    // later label is then skipped.
                    if(ZJ_X_Fayi==null)
                    {
                        // An empty result from FindText means the text is not a known number; a
                        // hit is used only if it yields both an X and a Y spacing.
                        string v = FuHaoList.FindText(t.Text);
                        if (v != "")
                        {
                            var x = JB_2ZJ_JJ.Extract(ref v, true);
                            var y = JB_2ZJ_JJ.Extract(ref v, false);
                            if (x != null && y != null)
                            {
                                ZJ_X_Fayi = x;
                                ZJ_Y_Fayi = y;
                                // Candidate labels gathered before the numbered one are discarded,
                                // because the numbered spacings take priority.
                                TS.Clear();
                                continue;
                            }

                        }
                        // Only text that JB.Replace turns into a recognised spacing string becomes
                        // a candidate label.
                        string tv = JB.Replace(t.Text, false);

                        if (JB_2ZJ_JJ.isJB_2ZJ_JJ(tv))
                        {
                            TS.Add(new Tuple<double, Point2d, string,Entity>(t.Angle, t.Point.To2d(), tv,e));
                        }
                    }
                }

            }

            // Four long segments is the minimum for two lines in each direction.
            if (EZS.Count < 4) return;

            var ST1 = EZS[0];


            // The first long segment sets the X direction, scaled by the factor Geometry.Reading
            // gives for it, and Y is its 90° rotation.
            var XV = ST1.Item2 * Geometry.Reading(ST1.Item2);
            var YV = XV.Rotate90();

            // When that segment is nearly vertical (dot with (0,1) at least 0.999), the world axes
            // are used instead, so the first segment then belongs to the Y family.
            if (Math.Abs(new Vector2d(0, 1) * XV) >= 0.999) { XV = new Vector2d(1, 0); YV = new Vector2d(0, 1); }
            YV *= Geometry.Reading(YV);

            // Segments whose direction has a dot product of at least 0.999 with XV, about 2.5° off
            // parallel or less, form the family of lines running along X.
            var LS1 = EZS.WhereAndRemove(e => Math.Abs(e.Item2 * XV) >= 0.999);
            if (LS1.Count < 2) return;

            // Reference line through the first segment's start, running along YV; each X-family
            // line is given the signed position where it crosses it.
            var L1 = new Line2d()
            {
                Point = ST1.Item1,
                Vector = YV
            };
            for (int i = 0; i < LS1.Count; i++)
            {
                ST1 = LS1[i];
                Point2d p = L1.IntersectPoint(new Line2d()
                {
                    Point = ST1.Item1,
                    Vector = ST1.Item2
                });

                // With a unit YV, d is the signed distance from the reference point: a line
                // crossing 300 units along YV gets d = 300, one crossing behind it gets a negative
                // value.
                double d = L1.Vector * (p - L1.Point);

                LS1[i] = new Tuple<Point2d, Vector2d, double,Entity>(ST1.Item1, ST1.Item2, d,ST1.Item4);
            }

            var LSx = LS1;

            LSx = LS1.OrderBy(ks => ks.Item3).ToList();

            // After sorting by position, a line less than 10 from the last kept one counts as a
            // duplicate; positions 0, 5, 300 reduce to 0 and 300, and RemoveAt with i-- makes the
            // next line compare against the kept one.
            for (int i = 1; i < LSx.Count; i++)
            {
                if (LSx[i].Item3 - LSx[i - 1].Item3 < 10) { LSx.RemoveAt(i--); }
            }

            if (LSx.Count < 2) return;

            // Same treatment for the Y family; the reference line keeps its point but is turned to
            // XV, so these positions are measured along X from the same origin.
            var LS2 = EZS.WhereAndRemove(e => Math.Abs(e.Item2 * YV) >= 0.999);
            if (LS2.Count < 2) return;
            L1.Vector = XV;

            for (int i = 0; i < LS2.Count; i++)
            {
                ST1 = LS2[i];
                Point2d p = L1.IntersectPoint(new Line2d()
                {
                    Point = ST1.Item1,
                    Vector = ST1.Item2
                });

                double d = L1.Vector * (p - L1.Point);

                LS2[i] = new Tuple<Point2d, Vector2d, double,Entity>(ST1.Item1, ST1.Item2, d,ST1.Item4);
            }


            var LSy = LS2;

            LSy = LS2.OrderBy(ks => ks.Item3).ToList();
            for (int i = 1; i < LSy.Count; i++)
            {
                if (LSy[i].Item3 - LSy[i - 1].Item3 < 10) { LSy.RemoveAt(i--); }
            }
            if (LSy.Count < 2) return;

            var x_jj = ZJ1.Value;
            var y_jj = ZJ2.Value;

            if (!ZJ_X_Fayi.HasValue)
            {
                Tuple<double,Point2d,string, Entity> tx = new Tuple<double, Point2d, string, Entity>(0, new Point2d(), "", null);
                Tuple<double, Point2d, string, Entity> ty = new Tuple<double, Point2d, string, Entity>(0,new Point2d(), "", null);
                // Text angles are read in radians: a label at angle 0 with XV = (1,0) gives a dot
                // of 1 and supplies the X spacing. Both an X-parallel and a Y-parallel label must
                // be found, and both are then queued for deletion.
                if (TS.GetFirst(g => Math.Abs(XV * new Vector2d(Math.Cos(g.Item1), Math.Sin(g.Item1))) >= 0.999, ref tx) &&
                    TS.GetFirst(g => Math.Abs(YV * new Vector2d(Math.Cos(g.Item1), Math.Sin(g.Item1))) >= 0.999, ref ty))
                {
                    x_jj = new JB_2ZJ_JJ(tx.Item3);
                    y_jj = new JB_2ZJ_JJ(ty.Item3);
                    PolylineS.Add(tx.Item4);
                    PolylineS.Add(ty.Item4);
                }
                else
                {
                    // Otherwise the candidate labels are interpreted by their wording and
                    // position.
                    FenXi5(TS, PolylineS, XV, YV, ref x_jj, ref y_jj);
                }
            }
            else
            {
                x_jj = ZJ_X_Fayi.Value;
                y_jj = ZJ_Y_Fayi.Value;
            }


            // Exactly six lines each way is read as three walls per direction, a 2×2 grid of
            // spans, which enables the L-shaped layout.
            if (LSx.Count == 6 && LSy.Count == 6)
            {
                L_BanJig jig = new L_BanJig(LSx, LSy);

                PromptPointResult r;

                // Each accepted point toggles a cell in the jig; the loop ends at the first prompt
                // that does not return OK.
                while ((r = tf.GetPoint("指定标注位置", jig)).Status == PromptStatus.OK)
                {
                    jig.SetPoint(r.Value.To2d());
                }

                // With no cell marked, the plate falls through to the ordinary two-bar layout.
                if (jig.FanX != -1 && jig.FanY != -1)
                {
                    FenXi_L(jig, OS, x_jj, y_jj, GetHao());

                    return;
                }
            }



            double swX = 0, ewX = 0;
            double swY = 0, ewY = 0;
            double ptX = 0;
            double ptY = 0;


            Line2d sA = new Line2d();
            Line2d eA = new Line2d();

            Line2d sB = new Line2d();
            Line2d eB = new Line2d();

            int slX = 0;
            int slY = 0;

            // LSx lines run along X, so they give the bounding lines sB and eB plus the bar count
            // across Y for the X bar; LSy gives sA and eA for the Y bar.
            FenXi2(LSx, ref sB, ref eB, ref swX, ref ewX, ref ptX, ref slX, (uint)x_jj.JJ);
            FenXi2(LSy, ref sA, ref eA, ref swY, ref ewY, ref ptY, ref slY, (uint)y_jj.JJ);

            // Both X-bar ends lie on sB, at the first and the last Y bounding line; the Y bar runs
            // along sA from sB to eB.
            var ptA = sA.IntersectPoint(sB);
            var ptB = eA.IntersectPoint(sB);


            var ptF = ptA;
            var ptC = sA.IntersectPoint(eB);

            // Each bar is moved into its span by the offset FenXi2 returned, measured from its
            // start line.
            ptA += YV * ptX;
            ptB += YV * ptX;

            ptF += XV * ptY;
            ptC += XV * ptY;


            string INS = Setting.InSeat;

            // Wall widths become end extensions; the X bar's ends use the Y family's widths
            // because those ends sit on Y lines.
            FenXi4(INS, ref swY, ref ewY);
            FenXi4(INS, ref swX, ref ewX);

            // Positive extensions push the ends outward past the lines; the −25 from FenXi3 pulls
            // an end 25 inside its line instead.
            ptA -= XV * swY;
            ptB += XV * ewY;

            ptF -= YV * swX;
            ptC += YV * ewX;

            var tB = ptB;
            var VXB = XV;
            Int32 IB = 1;
            // The X bar's end is pulled back along XV by whatever 板属性.取整 returns for the current
            // bar length; the Y bar gets the same along YV.
            ptB = tB - VXB * 板属性.取整(IB, (ptB - ptA).Length());

            var tC = ptC;
            var VYC = YV;
            Int32 IC = 1;
            ptC = tC - VYC * 板属性.取整(IC, (ptC - ptF).Length());
            

            // Each bar carries its count and spacing, and its label text is "底" followed by the
            // spacing value.
            SteelLine LX = new SteelLine(new SL_2JB_2ZJ(slX, x_jj), ptA, ptB, 0.7);
            SteelLine L2 = new SteelLine(new SL_2JB_2ZJ(slY, y_jj), ptF, ptC, 0.7);

            LX.BZstring = "底" + x_jj.JJ;
            L2.BZstring = "底" + y_jj.JJ;

            // Both bars share one number from GetHao, go on layer PUB_LINE_TEXT and use the
            // configured text height.
            LX.NumString = L2.NumString = GetHao();
            LX.Layer = L2.Layer = "PUB_LINE_TEXT";
            LX.TextHeight1 = LX.TextHeight2 = LX.TextHeight3 = L2.TextHeight1 = L2.TextHeight2 = L2.TextHeight3 = Setting.字高;

            OS.Add(LX);
            OS.Add(L2);
        }


        /// <summary>
        /// Builds one X bar in the jig's local frame and maps it to the world. x1, x2 are the outer
        /// and inner faces of the start wall and x3, x4 the inner and outer faces of the end wall.
        /// Example: x1 0, x2 200, x3 3200, x4 3400 with y 200 to 1700 gives (200,950) to (3200,950)
        /// before extensions, and the two 200 widths pass through FenXi4.
        /// </summary>
        private static SteelLine CreateX(double x1,double x2,double x3,double x4,double y1,double y2,Matrax3d m,Vector3d Vf,int SL,JB_2ZJ_JJ jj,string numString)
        {
            Point2d pt1 = new Point2d(x2, (y1 + y2) / 2);
            Point2d pt2 = new Point2d(x3, pt1.Y);

            double w1 = Math.Abs(x2 - x1);
            double w2 = Math.Abs(x4 - x3);

            string INS = Setting.InSeat;

            FenXi4(INS, ref w1, ref w2);

            // flag keeps the outward direction right when the faces come in decreasing order.
            double flag = x2 - x1 > 0 ? 1 : -1;

            pt1.X = pt1.X - w1 * flag;
            pt2.X = pt2.X + w2 * flag;

            pt2.X -= 板属性.取整(1, (pt2 - pt1).Length()) * flag;

            // Rotation by the jig's axis angle comes first, then translation by PF; the other
            // order would rotate the offset as well.
            pt1 = m * pt1; pt1 += Vf;
            pt2 = m * pt2; pt2 += Vf;

            SteelLine line = new SteelLine(new SL_2JB_2ZJ(SL, jj), pt1, pt2, 0.7);

            line.BZstring = "底" + jj.JJ;

            line.NumString = numString;
            line.Layer = "PUB_LINE_TEXT";

            line.TextHeight1 = line.TextHeight2 = line.TextHeight3 = Setting.字高;

            return line;
        }

        /// <summary>
        /// Mirror of CreateX with the axes swapped: the bar sits halfway between x1 and x2, runs
        /// from y2 to y3, and is extended by the widths y2−y1 and y4−y3 after FenXi4.
        /// </summary>
        private static SteelLine CreateY(double y1, double y2, double y3, double y4, double x1, double x2, Matrax3d m, Vector3d Vf, int SL, JB_2ZJ_JJ jj,string numString)
        {
            Point2d pt1 = new Point2d((x1 + x2) / 2, y2);
            Point2d pt2 = new Point2d(pt1.X, y3);

            double w1 = Math.Abs(y2 - y1);
            double w2 = Math.Abs(y4 - y3);

            string INS = Setting.InSeat;

            FenXi4(INS, ref w1, ref w2);

            double flag = y2 - y1 > 0 ? 1 : -1;

            pt1.Y = pt1.Y - w1 * flag;
            pt2.Y = pt2.Y + w2 * flag;

            pt2.Y -= 板属性.取整(1, (pt2 - pt1).Length()) * flag;

            pt1 = m * pt1; pt1 += Vf;
            pt2 = m * pt2; pt2 += Vf;

            SteelLine line = new SteelLine(new SL_2JB_2ZJ(SL, jj), pt1, pt2, 0.7);

            line.BZstring = "底" + jj.JJ;

            line.NumString = numString;
            line.Layer = "PUB_LINE_TEXT";

            line.TextHeight1 = line.TextHeight2 = line.TextHeight3 = Setting.字高;

            return line;
        }

        /// <summary>
        /// Shows the six-by-six wall grid during point input and records which of the four inner
        /// cells the user has marked. Lines pair as walls (0,1), (2,3), (4,5), so the spans between
        /// walls are index pairs (1,2) and (3,4).
        /// </summary>
        class L_BanJig : DrawJig
        {
            List<Tuple<Point2d, Vector2d, double, Entity>> XLS;
            List<Tuple<Point2d, Vector2d, double, Entity>> YLS;

            public Point2d PF;

            public Vector2d Vx;
            public Vector2d Vy;

            public double[] Xs;
            public double[] Ys;

            /// <summary>
            /// -1 means no cell is marked; FenXi_L runs only when both are set.
            /// </summary>
            public int FanX = -1;
            public int FanY = -1;

            public L_BanJig(List<Tuple<Point2d, Vector2d, double, Entity>> xLS,
                                   List<Tuple<Point2d, Vector2d, double, Entity>> yLS)
            {
                this.XLS = xLS;
                this.YLS = yLS;

                // Local origin where the first X line meets the first Y line; each Line2d here is
                // built with the direction first, then the point.
                PF = new Line2d(XLS[0].Item2, XLS[0].Item1).IntersectPoint(new Line2d(YLS[0].Item2, YLS[0].Item1));

                Vx = XLS[0].Item2;
                Vx *= Vector2d.Reading(Vx);

                
                Vy = Vx.Rotate90();

                // Xs holds each Y line's offset along Vx and Ys each X line's offset along Vy,
                // both from PF; Xs[0] and Ys[0] are 0 because PF lies on both first lines.
                Xs = new double[YLS.Count];
                Ys = new double[XLS.Count];

                for (int i = 0; i < XLS.Count; i++)
                {
                    Ys[i] = Vy * (XLS[i].Item1 - PF);
                }
                for (int i=0;i<YLS.Count;i++)
                {
                    Xs[i] = Vx * (YLS[i].Item1 - PF);
                }

            }

            /// <summary>
            /// Drawing happens in the local frame, translated to PF and rotated by Vx's angle, so
            /// the stored offsets are used directly; PushMatrix and PopMatrix keep that transform
            /// from affecting other drawing.
            /// </summary>
            public override void WorldDraw(Point3d pt, Geometry g)
            {
                double a = Vx.Angle();

                g.SetColor(Color.Red);

                g.PushMatrix();

                g.Translated(PF.To3d());
                g.Rotated(Vector3d.ZAxis, a);

                double w = Xs[Xs.Length - 1];
                for (int i=0;i<XLS.Count;i++)
                    g.DrawLine(0, Ys[i], w, Ys[i]);

                double h = Ys[Ys.Length - 1];
                for (int i=0;i<YLS.Count;i++)
                    g.DrawLine(Xs[i], 0, Xs[i], h);

                // Six lines give 2 cells per direction; the marked one is crossed out corner to
                // corner.
                for (int y = 0; y < XLS.Count / 2 - 1; y++)
                {
                    for (int x = 0; x < YLS.Count / 2 - 1; x++)
                    {
                        if (FanX == x && FanY == y)
                        {
                            g.DrawLine(Xs[x * 2 + 1], Ys[y * 2 + 1], Xs[x * 2 + 2], Ys[y * 2 + 2]);
                            g.DrawLine(Xs[x * 2 + 1], Ys[y * 2 + 2], Xs[x * 2 + 2], Ys[y * 2 + 1]);
                        }
                    }
                }

                g.PopMatrix();
            }

            /// <summary>
            /// Converts the point to local offsets, finds the span row that encloses Y and then the
            /// span column that encloses X, with either bound order accepted. Clicking the marked
            /// cell again clears it.
            /// </summary>
            public void SetPoint(Point2d pt)
            {
                Vector2d VT = pt - PF;

                double X = Vx * VT;
                double Y = Vy * VT;
                for (int i = 0; i < XLS.Count / 2 - 1; i++)
                {
                    double yf = Ys[i * 2 + 1];
                    double yc = Ys[i * 2 + 2];

                    if ((Y >= yf && Y <= yc) ||
                        (Y <= yf && Y >= yc))
                    {
                        for (int j = 0; j < YLS.Count / 2 - 1; j++)
                        {
                            double xf = Xs[j * 2 + 1];
                            double xc = Xs[j * 2 + 2];

                            if ((X >= xf && X <= xc) ||
                                (X <= xf && X >= xc))
                            {
                                if (FanX == j && FanY == i)
                                {
                                    FanX = FanY = -1;
                                    return;
                                }

                                FanX = j;
                                FanY = i;
                                return;
                            }
                        }
                        // A point inside a row but outside every column changes nothing.
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Builds four bars for an L-shaped plate whose marked cell is the missing part. In each
        /// direction one bar crosses the full width in the intact row or column and gets the count
        /// for that single span (B). The other covers only the cell beside the cut and gets the
        /// remainder of the full-depth count (A minus B).
        /// </summary>
        private static void FenXi_L(L_BanJig jig, List<Entity> OS,
            JB_2ZJ_JJ XJJ, JB_2ZJ_JJ YJJ, string numString)
        {
            double angA = jig.Vx.Angle();

            Matrax3d m = Matrax3d.CreateRotate(Vector3d.ZAxis, angA);

            Vector3d Vf = new Vector3d(jig.PF.X, jig.PF.Y, 0);

            // ww and hh are twice the start distance from Setting.起步距, evaluated with the spacing
            // as jj, and are taken off each clear span before GetSL counts bars.
            int ww = Math.Abs((int)Exp.Eval(Setting.起步距, false, "jj", XJJ.JJ)) * 2;
            int hh = Math.Abs((int)Exp.Eval(Setting.起步距, false, "jj", YJJ.JJ)) * 2;

            SteelLine lx1 = null, lx2 = null, ly1 = null, ly2 = null;

            // The A counts cover the whole inner depth from index 1 to index 4, middle wall
            // included.
            int slxA = Utility.GetSL((int)Math.Abs(jig.Ys[4] - jig.Ys[1]) - ww, (int)XJJ.JJ, 0.3);
            int slyA = Utility.GetSL((int)Math.Abs(jig.Xs[4] - jig.Xs[1]) - hh, (int)YJJ.JJ, 0.3);

            // Traced for cell (0,0): lx2 lies in row 1 across both columns (Xs[1] to Xs[4]) with
            // slxB bars, and lx1 lies in row 0 across column 1 only with slxA − slxB; the Y bars
            // follow the same pattern by column.
            if (jig.FanX == 0 && jig.FanY == 0)
            {
                int slxB = Utility.GetSL((int)Math.Abs(jig.Ys[3] - jig.Ys[4]) - ww, (int)XJJ.JJ, 0.3);
                int slyB = Utility.GetSL((int)Math.Abs(jig.Xs[3] - jig.Xs[4]) - hh, (int)YJJ.JJ, 0.3);

                lx1 = CreateX(jig.Xs[2], jig.Xs[3], jig.Xs[4], jig.Xs[5], jig.Ys[1], jig.Ys[2], m, Vf, slxA - slxB, XJJ, numString);
                lx2 = CreateX(jig.Xs[0], jig.Xs[1], jig.Xs[4], jig.Xs[5], jig.Ys[3], jig.Ys[4], m, Vf, slxB, XJJ, numString);

                ly1 = CreateY(jig.Ys[2], jig.Ys[3], jig.Ys[4], jig.Ys[5], jig.Xs[1], jig.Xs[2], m, Vf, slyA - slyB, YJJ,numString);
                ly2 = CreateY(jig.Ys[0], jig.Ys[1], jig.Ys[4], jig.Ys[5], jig.Xs[3], jig.Xs[4], m, Vf, slyB, YJJ,numString);
            }
            else if (jig.FanX == 0 && jig.FanY == 1)
            {
                int slxB = Utility.GetSL((int)Math.Abs(jig.Ys[1] - jig.Ys[2]) - ww, (int)XJJ.JJ, 0.3);
                int slyB = Utility.GetSL((int)Math.Abs(jig.Xs[3] - jig.Xs[4]) - hh, (int)YJJ.JJ, 0.3);

                lx1 = CreateX(jig.Xs[2], jig.Xs[3], jig.Xs[4], jig.Xs[5], jig.Ys[3], jig.Ys[4], m, Vf, slxA - slxB, XJJ, numString);
                lx2 = CreateX(jig.Xs[0], jig.Xs[1], jig.Xs[4], jig.Xs[5], jig.Ys[1], jig.Ys[2], m, Vf, slxB, XJJ, numString);

                ly1 = CreateY(jig.Ys[0], jig.Ys[1], jig.Ys[2], jig.Ys[3], jig.Xs[1], jig.Xs[2], m, Vf, slyA - slyB, YJJ,numString);
                ly2 = CreateY(jig.Ys[0], jig.Ys[1], jig.Ys[4], jig.Ys[5], jig.Xs[3], jig.Xs[4], m, Vf, slyB, YJJ,numString);
            }
            else if (jig.FanX == 1 && jig.FanY == 0)
            {
                int slxB = Utility.GetSL((int)Math.Abs(jig.Ys[3] - jig.Ys[4]) - ww, (int)XJJ.JJ, 0.3);
                int slyB = Utility.GetSL((int)Math.Abs(jig.Xs[1] - jig.Xs[2]) - hh, (int)YJJ.JJ, 0.3);

                lx1 = CreateX(jig.Xs[0], jig.Xs[1], jig.Xs[2], jig.Xs[3], jig.Ys[1], jig.Ys[2], m, Vf, slxA - slxB, XJJ, numString);
                lx2 = CreateX(jig.Xs[0], jig.Xs[1], jig.Xs[4], jig.Xs[5], jig.Ys[3], jig.Ys[4], m, Vf, slxB, XJJ, numString);

                ly1 = CreateY(jig.Ys[2], jig.Ys[3], jig.Ys[4], jig.Ys[5], jig.Xs[3], jig.Xs[4], m, Vf, slyA - slyB, YJJ,numString);
                ly2 = CreateY(jig.Ys[0], jig.Ys[1], jig.Ys[4], jig.Ys[5], jig.Xs[1], jig.Xs[2], m, Vf, slyB, YJJ,numString);
            }
            else if (jig.FanX == 1 && jig.FanY == 1)
            {
                int slxB = Utility.GetSL((int)Math.Abs(jig.Ys[1] - jig.Ys[2]) - ww, (int)XJJ.JJ, 0.3);
                int slyB = Utility.GetSL((int)Math.Abs(jig.Xs[1] - jig.Xs[2]) - hh, (int)YJJ.JJ, 0.3);

                lx1 = CreateX(jig.Xs[0], jig.Xs[1], jig.Xs[2], jig.Xs[3], jig.Ys[3], jig.Ys[4], m, Vf, slxA - slxB, XJJ,numString);
                lx2 = CreateX(jig.Xs[0], jig.Xs[1], jig.Xs[4], jig.Xs[5], jig.Ys[1], jig.Ys[2], m, Vf, slxB, XJJ, numString);

                ly1 = CreateY(jig.Ys[0], jig.Ys[1], jig.Ys[2], jig.Ys[3], jig.Xs[3], jig.Xs[4], m, Vf, slyA - slyB, YJJ,numString);
                ly2 = CreateY(jig.Ys[0], jig.Ys[1], jig.Ys[4], jig.Ys[5], jig.Xs[1], jig.Xs[2], m, Vf, slyB, YJJ,numString);

            }



            if (lx1 != null) OS.Add(lx1);
            if (lx2 != null) OS.Add(lx2);

            if (ly1 != null) OS.Add(ly1);
            if (ly2 != null) OS.Add(ly2);
        }

        /// <summary>
        /// From a sorted family of lines, picks the start and end lines that bound the bar, the
        /// wall width at each end, the bar's offset Pt from the start line and the total bar count
        /// SL. Lines are read as walls in pairs; with an odd count, comparing the first two gaps
        /// decides which end has only a single edge. Widths it does not set keep the caller's
        /// value, and SL is added onto the caller's value.
        /// </summary>
        private static void FenXi2(List<Tuple<Point2d, Vector2d, double,Entity>> LS,
               ref Line2d sL, ref Line2d eL,
               ref double sW, ref double eW,
               ref double Pt, ref int SL, uint jj)
        {

            // Twice the start distance, evaluated with the spacing as jj, taken off every span
            // before counting.
            int ww = Math.Abs((int)Exp.Eval(Setting.起步距, false, "jj", jj)) * 2;

            if (LS.Count > 2)
            {
                // Even count, walls at both ends: lines at 0, 200, 3200, 3400, 6400, 6600 give sL
                // at 200, eL at 6400, widths 200 and 200, Pt = 1500 and SL counted over the spans
                // 200–3200 and 3400–6400.
                if (LS.Count % 2 == 0)
                {
                    sL.Point = LS[1].Item1;
                    sL.Vector = LS[1].Item2;

                    eL.Point = LS[LS.Count - 2].Item1;
                    eL.Vector = LS[LS.Count - 2].Item2;

                    sW = Math.Abs(LS[1].Item3 - LS[0].Item3);
                    eW = Math.Abs(LS[LS.Count - 1].Item3 - LS[LS.Count - 2].Item3);

                    // With a single span (four lines) the bar sits at 0.3 of it instead of the
                    // middle.
                    if (LS.Count > 4)
                        Pt = (LS[2].Item3 - LS[1].Item3) * 0.5;
                    else
                        Pt = (LS[2].Item3 - LS[1].Item3) * 0.3;

                    for (int i = 1; i < LS.Count - 2; i += 2)
                    {
                        SL += Utility.GetSL((int)(LS[i + 1].Item3 - LS[i].Item3) - ww, (int)jj, 0.3);
                    }


                }//偶数
                else
                {
                    // Odd count with the first gap at least as large as the second: that gap is a
                    // span, the start has no wall and sW is left unset.
                    if (Math.Abs(LS[1].Item3 - LS[0].Item3) >= Math.Abs(LS[2].Item3 - LS[1].Item3))
                    {
                        sL.Point = LS[0].Item1;
                        sL.Vector = LS[0].Item2;

                        eL.Point = LS[LS.Count - 2].Item1;
                        eL.Vector = LS[LS.Count - 2].Item2;

                        eW = Math.Abs(LS[LS.Count - 1].Item3 - LS[LS.Count - 2].Item3);


                        // Pt runs from LS[0] to the middle of the last span; lines at 0, 3000,
                        // 3200, 6200, 6400 give 3200 + 3000·0.5 = 4700, with spans (0,1) and
                        // (2,3).
                        if (LS.Count > 3)
                            Pt = LS[LS.Count - 3].Item3 - LS[0].Item3 + (LS[LS.Count - 2].Item3 - LS[LS.Count - 3].Item3) * 0.5;
                        else
                            Pt = (LS[1].Item3 - LS[0].Item3) * 0.3;

                        for (int i = 0; i < LS.Count - 2; i += 2)
                        {
                            SL += Utility.GetSL((int)(LS[i + 1].Item3 - LS[i].Item3) - ww, (int)jj, 0.3);
                        }

                    }//偏头
                    else
                    {
                        // Otherwise the first gap is a wall and the far end has no wall, so eW
                        // stays unset and the spans are (1,2), (3,4) and so on.
                        sL.Point = LS[1].Item1;
                        sL.Vector = LS[1].Item2;

                        eL.Point = LS[LS.Count - 1].Item1;
                        eL.Vector = LS[LS.Count - 1].Item2;

                        sW = Math.Abs(LS[1].Item3 - LS[0].Item3);


                        if (LS.Count > 3)
                            Pt = (LS[2].Item3 - LS[1].Item3) * 0.5;
                        else
                            Pt = (LS[2].Item3 - LS[1].Item3) * 0.3;

                        for (int i = 1; i < LS.Count - 1; i += 2)
                        {
                            SL += Utility.GetSL((int)(LS[i + 1].Item3 - LS[i].Item3) - ww, (int)jj, 0.3);
                        }

                    }//偏尾
                }
            }
            else
            {
                // Two lines make one span with no walls, so both widths keep the caller's 0; here
                // SL is assigned rather than added.
                sL.Point = LS[0].Item1;
                sL.Vector = LS[0].Item2;

                eL.Point = LS[1].Item1;
                eL.Vector = LS[1].Item2;

                Pt = (LS[1].Item3 - LS[0].Item3) * 0.3;
                SL = Utility.GetSL((int)(LS[1].Item3 - LS[0].Item3) - ww, (int)jj, 0.3);
            }


        }

        /// <summary>
        /// Turns a wall width into an end extension. A width under 20, the unset 0 included, gives
        /// −25, so the bar end stops 25 inside its line; otherwise a blank InSeat gives 0 and any
        /// other text is evaluated by Exp.Eval with len bound to the width.
        /// </summary>
        private static void FenXi3(string v, ref double W)
        {
            if (W < 20) { W = -25; return; }

            if (String.IsNullOrWhiteSpace(v))
            {
                W = 0;
            }
            else
            {
                W = Exp.Eval(v, false, "len", W);
            }
        }
        /// <summary>
        /// Applies FenXi3 to both ends with the same expression.
        /// </summary>
        private static void FenXi4(string v, ref double sW, ref double eW)
        {
            FenXi3(v, ref sW);
            FenXi3(v, ref eW);
        }

        /// <summary>
        /// Sets spacings from the candidate labels when no axis-aligned pair did. Labels whose
        /// wording FenXi6 understands are applied in list order and queued for deletion, stopping
        /// once X and Y have both been set by one label or several. The leftovers are assigned by
        /// orientation or, for a parallel pair, by relative position.
        /// </summary>
        private static void FenXi5(List<Tuple<double,Point2d,string, Entity>> ts, List<Entity> PolylineS,
            Vector2d xV,Vector2d yV,ref JB_2ZJ_JJ xJ,ref JB_2ZJ_JJ yJ)
        {
            if (ts.Count == 0) return;

            bool isX = false;
            bool isY = false;
            var ts1 = new List<Tuple<double, Point2d,string, Entity>>();
            for(int i = 0; i < ts.Count; i++)
            {
                if(FenXi6(ts[i].Item3, ref xJ, ref yJ, ref isX, ref isY))
                {
                    PolylineS.Add(ts[i].Item4);
                    if(isX)
                    {
                        if(isY)
                        {
                            return;
                        }
                    }
                }else
                {
                    ts1.Add(ts[i]);
                }
            }

            // Only exactly one or two leftovers are used; with a parallel pair both spacings come
            // from those two labels, replacing whatever FenXi6 set.
            if (ts1.Count == 2)
            {
                // With parallel labels, position decides. A label at least 10 units further along
                // yV than the other gives the x spacing; otherwise the label further against xV
                // gives it.
                if (Math.Abs(Math.Cos(ts1[0].Item1 - ts1[1].Item1)) > 0.999)
                {
                    double ff = yV * (ts1[1].Item2 - ts1[0].Item2);
                    if (Math.Abs(ff) < 10)
                    {
                        ff = xV * (ts1[1].Item2 - ts1[0].Item2);
                        if (ff < 0)
                        {
                            xJ = new JB_2ZJ_JJ(ts1[1].Item3);
                            yJ = new JB_2ZJ_JJ(ts1[0].Item3);
                        }
                        else
                        {
                            xJ = new JB_2ZJ_JJ(ts1[0].Item3);
                            yJ = new JB_2ZJ_JJ(ts1[1].Item3);
                        }
                    }else if(ff>0)
                    {
                        xJ = new JB_2ZJ_JJ(ts1[1].Item3);
                        yJ = new JB_2ZJ_JJ(ts1[0].Item3);
                    }else
                    {
                        xJ = new JB_2ZJ_JJ(ts1[0].Item3);
                        yJ = new JB_2ZJ_JJ(ts1[1].Item3);
                    }
                    PolylineS.Add(ts1[0].Item4);
                    PolylineS.Add(ts1[1].Item4);
                }else
                {
                    // Non-parallel pair: each label sets the spacing its direction matches, unless
                    // that direction is already set by FenXi6 or the other leftover.
                    for(int i = 0; i < 2; i++)
                    {
                        Vector2d sV = new Vector2d(Math.Cos(ts1[i].Item1), Math.Sin(ts1[i].Item1));
                        if (Math.Abs(sV * xV) > 0.999 && !isX)
                        {
                            xJ = new JB_2ZJ_JJ(ts1[i].Item3);
                            PolylineS.Add(ts1[i].Item4);
                            isX = true;
                        }else if(Math.Abs(sV*yV)>0.999 && !isY)
                        {
                            yJ = new JB_2ZJ_JJ(ts1[i].Item3);
                            PolylineS.Add(ts1[i].Item4);
                            isY = true;
                        }
                    }
                }            
            }
            else if (ts1.Count == 1)
            {
                // A single leftover fills only the direction it lines up with, and only if that
                // direction is still unset.
                Vector2d vv = new Vector2d(Math.Cos(ts1[0].Item1), Math.Sin(ts1[0].Item1));
                if(Math.Abs(vv*xV)>0.999 && !isX)
                {
                    xJ = new JB_2ZJ_JJ(ts1[0].Item3);
                    PolylineS.Add(ts1[0].Item4);
                    isX = true;
                }else if(Math.Abs(vv * yV) > 0.999 && !isY)
                {
                    yJ = new JB_2ZJ_JJ(ts1[0].Item3);
                    PolylineS.Add(ts1[0].Item4);
                    isY = true;
                }
            }
        }

        /// <summary>
        /// Reads one label. If both an X and a Y spacing extract, both are set. If the second
        /// extraction fails, keywords place the first: 横筋 or 放射筋 mark X, 纵筋 or 合长筋 mark Y, and text
        /// with both sets both to that spacing. Returns false only when neither keyword group
        /// appears; when the second extraction succeeds alone, it returns true with nothing
        /// assigned.
        /// </summary>
        private static bool FenXi6(string t,ref JB_2ZJ_JJ xJ,ref JB_2ZJ_JJ yJ,ref bool isX,ref bool isY)
        {
            var x = JB_2ZJ_JJ.Extract(ref t, true);
            var y = JB_2ZJ_JJ.Extract(ref t, false);

            if(x != null && y != null)
            {
                xJ = x.Value;
                yJ = y.Value;
                isX = isY = true;
            }else if(y == null)
            {
                var xRes = t.Contains("横筋")||t.Contains("放射筋");
                var yRes = t.Contains("纵筋") || t.Contains("合长筋");
                if(xRes&&yRes)
                {
                    xJ = yJ = x.Value;
                    isX = isY = true;
                }else if(xRes)
                {
                    xJ = x.Value;
                    isX = true;
                }else if(yRes)
                {
                    yJ = x.Value;
                    isY = true;
                }else
                {
                    return false;
                }
            }
            return true;
        }
    }
}
