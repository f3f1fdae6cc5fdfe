/*
 * Tests drawing calls against a rectangular pick box instead of rendering them. Each primitive
 * goes through the world, model and projection matrices into GDI pixel coordinates, and each
 * segment or bounding box gets a result of 0 (a miss), 1 or 2, which is counted in Val. Segments
 * from DrawLine, DrawPolyline and hatch fills are classified by LINE, while MoveTo/LineTo (used by
 * arcs and, through the VGL callbacks, circles) go through mBound.IntersectLine and can also set
 * Stop to fix the outcome early. Text, circles, arcs and polygons are first culled by BOUND on
 * their screen bounding box. After an entity is drawn, isOK turns the tallies and Stop into a
 * yes/no for the current selection mode and clears them, so it must be called once per entity
 * before the next one is drawn.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

using Grand;
using Rain;

namespace Snow
{
    //取像素
    internal class GeometryPick : Geometry, IWalkShape
    {
        /// <summary>
        /// Read and cleared by isOK. DrawString does no work while it is nonzero, and LineTo,
        /// DrawString and DrawMString set it to 1 on a content-mode hit or to -1 when an edge-mode
        /// pick fails.
        /// </summary>
        protected int Stop; //1:停止枚举像素,-1:退出,0:枚举
        /// <summary>
        /// Pick box in pixels, used by IntersectLine, Intersect and BOUND. SP and EP copy its
        /// corners for LINE and InTriangle.
        /// </summary>
        protected Bounds mBound; //图元的包容盒
        /// <summary>
        /// _Points[0] holds the first vertex of the current VGL primitive and _Points[1] the latest
        /// one; null means the next vertex starts a new run.
        /// </summary>
        private Point[] _Points; //池子
        /// <summary>
        /// Primitive type passed to _Begin; _End reads it to decide whether to close a LINE_LOOP.
        /// </summary>
        private uint _Mode;
        /// <summary>
        /// Pen position for MoveTo/LineTo; only element 0 is used in this class.
        /// </summary>
        private Point[] Points = new Point[3]; //顶点数组
        protected Matrax3d projMatrax; //投影矩阵
        protected Matrax3d modelMatrax; //模型矩阵
        protected int V_Width; //视口宽度
        protected int V_Height; //视口高度
        /// <summary>
        /// Changed by Translated, Rotated and Scaled, and applied before modelMatrax in FormPoint.
        /// </summary>
        protected Matrax3d worldMatrax; //自定义变换矩阵
        /// <summary>
        /// PushMatrix/PopMatrix pairs in the text and circle methods keep their local translation
        /// and rotation from affecting later primitives.
        /// </summary>
        protected Stack<Matrax3d> worldMatraxS; //自定义变换矩阵堆栈,用于保存/恢复世界矩阵
        protected Point SP; //拾取框的左上角点
        protected Point EP; //拾取框的右下角点
        protected bool isLselect; //类型:True 选择图元的线条,False选择包含在里面的全部图元
        /// <summary>
        /// Tally indexed by classification result: Val[0] counts misses, and Val[1] and Val[2]
        /// count the two kinds of hit. Any result used as an index must be 0, 1 or 2.
        /// </summary>
        protected UInt32[] Val; //序列:0,1,j

        /// <summary>
        /// Takes the projection and model matrices from the context, or Matrax3d.Normal for both
        /// when there is no context. EP is the box corner at X + Width, Y + Height.
        /// </summary>
        internal GeometryPick(Context g, Dictionary<string, DimType> d, int w, int h, bool isL, Bounds box)
            : base(g, d)
        {
            this.projMatrax = g != null ? g.projMatrax : Matrax3d.Normal;
            this.modelMatrax = g != null ? g.modelMatrax : Matrax3d.Normal;
            this.V_Width = w;
            this.V_Height = h;
            this.worldMatrax = Matrax3d.Normal;
            this.worldMatraxS = new Stack<Matrax3d>();

            this.SP = new Point(box.X, box.Y); //拾取框的左上角点
            this.EP = new Point(box.X + box.Width, box.Y + box.Height); //拾取框的右下角点
            this.mBound = box;
            isLselect = isL;
            this.Val = new UInt32[] { 0, 0, 0 };
        }

        //将点格式化到屏幕上
        protected Point FormPoint(Point3d pt)
        {
            //* 世界变换,模型变换,投影到屏幕,转换到GDI坐标
            Point3d pts = worldMatrax * pt;
            // Scaling by the viewport size and then halving maps a projected -1..1 to 0..width and
            // flips Y for GDI. For example, width 800 and projected X 0.5 give (800 + 400) * 0.5 =
            // 600, and height 600 with projected Y 0.5 gives (600 - 300) * 0.5 = 150.
            Point3d ptm = modelMatrax * pts;
            //投影到屏幕
            pts = projMatrax * ptm;
            pts.X *= V_Width;
            pts.Y *= V_Height;
            //转换到GDI坐标
            Point pt2d = new Point((int)(((double)V_Width + pts.X) * 0.5), (int)(((double)V_Height - pts.Y) * 0.5));

            return pt2d;
        }

        #region 定位点

        /// <summary>
        /// Projects the point and makes it the start of the next LineTo segment; nothing is tested
        /// or counted.
        /// </summary>
        internal void MoveTo(Point3d pt)
        {
            Points[0] = FormPoint(pt);
        }

        public void MoveTo(Point2d pt)
        {
            MoveTo(pt.To3d());
        }

        private void MoveTo(Point pt)
        {
            Points[0] = pt;
        }

        internal void LineTo(Point3d pt)
        {
            Point pt1 = FormPoint(pt);
            LineTo(pt1);
        }

        public void LineTo(Point2d pt)
        {
            LineTo(pt.To3d());
        }

        /// <summary>
        /// Classifies the segment from the pen to pt with mBound.IntersectLine, counts the result
        /// and moves the pen. In edge mode any result other than 1 sets Stop to -1, so isOK fails.
        /// In content mode any crossing sets Stop to 1, so isOK succeeds.
        /// </summary>
        private void LineTo(Point pt)
        {
            //以线和盒子相交:0,或者1,或者2
            int val = mBound.IntersectLine(Points[0], pt);

            if (isLselect)
            {
                //选择边线
                if (val != 1) Stop = -1; //线与盒子不相交(为0)或相交在2条及以上边(为2)
            }
            else
            {
                //选择内容
                if (val > 0) Stop = 1; //线与盒子相交
            }
            Val[val]++;

            // Moving the pen chains consecutive LineTo calls into a polyline.
            Points[0] = pt;
        }
        #endregion

        #region 基本图形
        /// <summary>
        /// Classifies a screen segment against the SP-EP box. It returns 1 when both ends are
        /// inside, and 0 when the segment's X or Y range misses the box or no box edge is crossed.
        /// It returns 2 when the segment crosses one of the box edges.
        /// </summary>
        protected int LINE(Point spt, Point ept)
        {
            //直线绘制

            //如果两个点在矩形内
            if (Utility.Contain(SP, EP, spt) && Utility.Contain(SP, EP, ept)) return 1;

            //判断是否相交
            Int32 ax = spt.X >= ept.X ? ept.X : spt.X;//线X轴上的最小值
            Int32 bx = spt.X <= ept.X ? ept.X : spt.X;//线X轴上的最大值

            //矩形区域的X范围
            Int32 dx = (SP.X <= ax ? ax : SP.X);
            // The overlap of the two X ranges is [dx, ex]. For example, a segment over X 10..20
            // and a box over 30..50 give dx = 30 and ex = 20, so they cannot meet.
            Int32 ex = (EP.X >= bx ? bx : EP.X);
            if (dx > ex) return 0;//不相交

            //线段的Y轴范围
            ax = spt.Y >= ept.Y ? ept.Y : spt.Y;//线Y轴上的最小值
            bx = spt.Y <= ept.Y ? ept.Y : spt.Y;//线Y轴上的最大值

            //矩形区域的Y范围
            dx = (SP.Y <= ax ? ax : SP.Y);
            ex = (EP.Y >= bx ? bx : EP.Y);
            if (dx > ex) return 0;

            //如果两个点一个在矩形内 或者 两个点不在矩形内但是相交
            Point spx = new Point(SP.X, EP.Y);
            if (Utility.LineAndLine(SP, spx, spt, ept))
            {
                return 2;
            }

            spx = new Point(SP.X, EP.Y);
            if (Utility.LineAndLine(spx, EP, spt, ept))
            {
                return 2;
            }

            spx = new Point(EP.X, SP.Y);
            if (Utility.LineAndLine(EP, spx, spt, ept))
            {
                return 2;
            }

            spx = new Point(EP.X, SP.Y);
            if (Utility.LineAndLine(SP, spx, spt, ept))
            {
                return 2;
            }

            return 0;
        }

        /// <summary>
        /// Classifies a screen triangle. It returns 0 when its bounding box lies wholly past one
        /// side of the pick box, and 2 when all three edges cross box edges. It returns 1 when any
        /// edge touches the box or a box corner lies inside the triangle.
        /// </summary>
        protected int InTriangle(Point pt1, Point pt2, Point pt3)
        {
            //被分割的三角形
            Int32 fx1 = pt1.X;
            Int32 fx2 = pt1.X;
            Int32 fy1 = pt1.Y;
            Int32 fy2 = pt1.Y;

            fx1 = fx1 <= pt2.X ? fx1 : pt2.X;//min
            fy1 = fy1 <= pt2.Y ? fy1 : pt2.Y;//min
            fx2 = fx2 >= pt2.X ? fx2 : pt2.X;//max
            fy2 = fy2 >= pt2.Y ? fy2 : pt2.Y;//max

            fx1 = fx1 <= pt3.X ? fx1 : pt3.X;//min
            fy1 = fy1 <= pt3.Y ? fy1 : pt3.Y;//min
            fx2 = fx2 >= pt3.X ? fx2 : pt3.X;//max
            fy2 = fy2 >= pt3.Y ? fy2 : pt3.Y;//max

            // Since fx1 <= fx2 and fy1 <= fy2, each test holds exactly when the whole triangle
            // lies past that side of the box.
            if (fx1 < SP.X && fx2 < SP.X) return 0;
            if (fx1 > EP.X && fx2 > EP.X) return 0;
            if (fy1 < SP.Y && fy2 < SP.Y) return 0;
            if (fy1 > EP.Y && fy2 > EP.Y) return 0;

            Int32 lv1, lv2, lv3;
            lv1 = LINE(pt1, pt2);
            lv2 = LINE(pt2, pt3);
            lv3 = LINE(pt3, pt1);
            if (lv1 == 2 && lv2 == 2 && lv3 == 2)
            {
                //所有边线与拾取框相交，返回2
                return 2;
            }
            if (lv1 != 0 || lv2 != 0 || lv3 != 0)
            {
                //边线与拾取框相交，返回1
                return 1;
            }

            //三角形的任意一点在拾取框内
            if (Utility.PointInTriangle(pt1, pt2, pt3, SP)) return 1;
            // The other corners are also checked, so a box lying wholly inside the triangle, which
            // no triangle edge touches, still returns 1.
            if (Utility.PointInTriangle(pt1, pt2, pt3, EP)) return 1;
            Point spx = new Point(EP.X, SP.Y);
            if (Utility.PointInTriangle(pt1, pt2, pt3, spx))
            {
                return 1;
            }

            spx = new Point(SP.X, EP.Y);
            if (Utility.PointInTriangle(pt1, pt2, pt3, spx))
            {
                return 1;
            }

            //三角形被拾取框完全包含，相当于不相交
            return 0;
        }

        /// <summary>
        /// Projects four corners through the current matrices, builds their screen bounding box and
        /// returns mBound.Intersect for it. Callers treat 0 as a miss.
        /// </summary>
        private Int32 BOUND(Point3d p1, Point3d p2, Point3d p3, Point3d p4)
        {
            //多边形被分割后的外包围盒
            Bounds bd = new Bounds(FormPoint(p1));
            bd.Add(FormPoint(p2));
            bd.Add(FormPoint(p3));
            bd.Add(FormPoint(p4));
            return mBound.Intersect(bd);
        }
        #endregion

        //是否满足输出条件
        internal bool isOK()
        {
            // Decides whether the entity drawn since the last call is picked, then clears Stop and
            // Val. Edge mode needs Stop 0 and only result-1 segments: Val {0, 3, 0} passes, but
            // {1, 3, 0} fails. Content mode passes on any hit, or whenever Stop was set.
            bool bos = false;
            if (this.isLselect)
            {
                //选择边线,与图元恰好相交于边线时成立
                if (Stop == 0) bos = Val[1] > 0 && Val[0] == 0 && Val[2] == 0;
            }
            else
            {
                //选择内容
                if (Stop == 0) bos = Val[1] > 0 || Val[2] > 0;
                else bos = true;
            }
            Stop = 0;
            Val[0] = 0;
            Val[1] = 0;
            Val[2] = 0;
            return bos;
        }

        //覆盖基类函数------------------------------------------------------------------

        //颜色值
        public override void SetColor(System.Drawing.Color c) { }
        /// <summary>
        /// Colour has no effect on picking, so the SetColor overloads do nothing.
        /// </summary>
        public override void SetColor(byte r, byte g, byte b, byte a) { }
        public override void SetColor(byte r, byte g, byte b) { }
        //矩阵方法--这是一个存储过程，最后存储到stack中
        public override void PushMatrix()
        {
            // Saves only worldMatrax; this class never changes the model and projection matrices
            // after construction.
            this.worldMatraxS.Push(worldMatrax);
        }
        //矩阵方法--这是一个载入过程，从stack中存储出来
        public override void PopMatrix()
        {
            // An unmatched PopMatrix leaves the current matrix in place instead of throwing.
            if (this.worldMatraxS.Count == 0) return;
            Matrax3d m = this.worldMatraxS.Pop();
            worldMatrax = m;
        }
        public override void Translated(Point3d pt)
        {
            Vector3d v = new Vector3d(pt.X, pt.Y, pt.Z);
            Matrax3d m = Matrax3d.CreateTranslated(v);
            // Each new transform is multiplied on the right of worldMatrax, the side FormPoint
            // applies the point on, so it acts on coordinates before the transforms already there.
            Matrax3d dm = this.worldMatrax * m;
            this.worldMatrax = dm;
        }
        public override void Rotated(Vector3d n, double a)
        {
            // A zero angle skips building a rotation matrix.
            if (a != 0)
            {
                Matrax3d m = Matrax3d.CreateRotate(n, a);
                Matrax3d dm = this.worldMatrax * m;
                this.worldMatrax = dm;
            }
        }
        public override void Scaled(double x, double y, double z)
        {
            Matrax3d m = Matrax3d.CreateScaled(x, y, z);
            Matrax3d dm = this.worldMatrax * m;
            this.worldMatrax = dm;
        }
        //图形方法
        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {
            // Stroke widths are ignored; only the centre line is tested.
            this.DrawLine(sp.To3d(), ep.To3d());
        }
        public override void DrawLine(Point2d sp, Point2d ep)
        {
            this.DrawLine(sp.To3d(), ep.To3d());
        }
        public override void DrawLine(Point3d sp, Point3d ep)
        {
            Point p2d = FormPoint(sp);
            Point p2de = FormPoint(ep);
            // Unlike LineTo, this path neither moves the pen nor changes Stop; it only adds one
            // tally.
            Int32 val = LINE(p2d, p2de);
            Val[val]++;
        }
        public override void DrawLine(double x1, double y1, double x2, double y2)
        {
            Point3d ep = new Point3d(x2, y2, 0);
            Point3d sp = new Point3d(x1, y1, 0);
            this.DrawLine(sp, ep);
        }

        /// <summary>
        /// Hook called by DrawString and DrawMString with the original text arguments when a
        /// content-mode pick hits a glyph; it is empty here.
        /// </summary>
        protected virtual void EditBegin(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {

        }

        public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            // Once Stop has fixed the outcome for the current entity, further text is skipped.
            if (this.Stop != 0) return;
            if (txt == null || txt.Length == 0) return;

            //创建图
            ShxShape[] shps = new ShxShape[txt.Length];
            double[] widths = new double[txt.Length];
            double textsW = 0;
            // The text width is the sum of each glyph's width at height H and factor Xz.
            for (int i = 0; i < txt.Length; i++)
            {
                shps[i] = TextStyle.Default.GetShape(txt[i]);
                widths[i] = shps[i].GetWidth(H, Xz);
                textsW += widths[i];
            }

            //初始位置,右对齐和混合对齐方式未处理
            double ox = 0;
            double oy = 0;//低对齐
            // Bits 0-1 choose the horizontal anchor: 0 keeps pt at the left, 1 centres, and 2
            // right-aligns. Bits 2-3 shift the box down by 0, H/2 or H. For example, alignment 6
            // gives oala 2 and hov 1, so ox = -textsW and oy = -H/2.
            int oala = alignment & 3;
            int hov = (alignment >> 2) & 3;
            if (oala == 1)
            {
                //X中对齐
                ox = -textsW * 0.5;
            }
            else if (oala == 2)
            {
                //右对齐
                ox = -textsW;
            }

            //初始位置,右对齐和混合对齐方式未处理
            if (hov == 1)
            {
                //X中对齐
                oy = -H * 0.5;
            }
            else if (hov == 2)
            {
                //右对齐
                oy = -H;
            }

            Int32 val = 0;
            //进入矩阵系
            this.PushMatrix();
            // Translating and then rotating about Z lets glyph offsets be given in the text's own
            // frame.
            Translated(pt);
            Rotated(new Vector3d(0, 0, 1), A);
            //文字包围盒不大于1个像素,返回
            if (BOUND(new Point3d(ox, oy, 0), new Point3d(ox + textsW, oy, 0), new Point3d(ox + textsW, oy + H, 0), new Point3d(ox, oy + H, 0)) == 0)
            {
                // A text box that misses the pick box counts as one miss, and no glyph is drawn.
                Val[0]++;
                this.PopMatrix();
                return;
            }

            // Earlier tallies are set aside so isOK judges each glyph's segments alone. They are
            // restored after the loop, with one entry added per judged glyph.
            UInt32[] lvalold = new UInt32[] { Val[0], Val[1], Val[2] };
            Val[0] = Val[1] = Val[2] = 0;


            //遍历每个形图文字
            for (int i = 0; i < txt.Length; i++)
            {
                //绘制每个形
                shps[i].PickDraw(this, new Point2d(ox, oy), H, Xz, ref val);
                ox += widths[i];
                // In edge mode, a passing glyph adds one result-1 entry and a failing one sets
                // Stop to -1, which ends the text. In content mode, the first passing glyph sets
                // Stop to 1, calls EditBegin and ends the loop, and a failing glyph adds a miss.
                // Stop is assigned after isOK because isOK clears it.
                if (val > 0)   //与多线段相交的线条个数
                {
                    //正好经过线条
                    if (isOK())
                    {
                        if (this.isLselect) lvalold[1]++;
                        else
                        {
                            this.Stop = 1;
                            this.EditBegin(txt, pt, H, A, Xz, alignment);
                            break;
                        }
                    }
                    else
                    {
                        if (this.isLselect) { Stop = -1; break; }
                        lvalold[0]++;
                    }
                }
            }
            // Restoring the saved tallies drops the per-glyph counts; any Stop set above is left
            // for the caller's isOK.
            Val[0] = lvalold[0];
            Val[1] = lvalold[1];
            Val[2] = lvalold[2];

            this.PopMatrix();
        }

        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (txt == null || txt.Length == 0) return;

            // Each line takes one slot, at most one per newline plus the last line, so txt.Length
            // + 1 slots always suffice.
            Point2d[] pts = new Point2d[txt.Length + 1];
            int ptsi = 0;

            double ttw = 0;
            double w = 0;//文字最大宽度
            double yd = 0;

            // Lines are 1.2 * H apart. Each newline records the finished line's width and Y, moves
            // yd down by lineH and updates the widest width w.
            double lineH = H * 1.2;
            ShxShape[] shps = new ShxShape[txt.Length];
            double[] widths = new double[txt.Length];
            for (int i = 0; i < txt.Length; i++)
            {
                shps[i] = TextStyle.Default.GetShape(txt[i]);
                widths[i] = shps[i].GetWidth(H, Xz);
                if (shps[i].CharIndex == '\n')
                {
                    //下一行
                    pts[ptsi++] = new Point2d(ttw, yd);
                    yd -= lineH;
                    w = Math.Max(w, ttw);
                    ttw = 0;
                    continue;
                }
                ttw += widths[i];
            }
            //最后一行
            w = Math.Max(w, ttw);
            pts[ptsi++] = new Point2d(ttw, yd);

            //初始位置,右对齐和混合对齐方式未处理
            double ox = 0;
            double oy = 0;//低对齐
            // by is the full block height: H plus the drop to the last line. For example, two
            // lines with H = 10 give yd = -12 and by = 22.
            double by = H - yd;
            int oala = alignment & 3;
            int hov = (alignment >> 2) & 3;
            if (oala == 1)
            {
                //X中对齐
                ox = -w * 0.5;
            }
            else if (oala == 2)
            {
                //右对齐
                ox = -w;
            }

            //初始位置,右对齐和混合对齐方式未处理
            if (hov == 1)
            {
                //X中对齐
                oy = -by * 0.5;
                // yd becomes the offset added to every line's Y so the block fills the aligned
                // box. With the two-line example, middle gives oy = -11 and yd = 1 (lines at 1 and
                // -11), and top gives oy = -22 and yd = -10. Bottom gives yd = 12 (lines at 12 and
                // 0).
                yd = by * 0.5 - H;
            }
            else if (hov == 2)
            {
                //右对齐
                oy = -by;
                yd = -H;
            }
            else
            {
                yd = -yd;
            }

            //进入矩阵系
            this.PushMatrix();
            Translated(pt);
            Rotated(new Vector3d(0, 0, 1), A);
            //文字包围盒不大于1个像素,返回
            if (BOUND(new Point3d(ox, oy, 0), new Point3d(ox + w, oy, 0), new Point3d(ox + w, oy + by, 0), new Point3d(ox, oy + by, 0)) == 0)
            {
                Val[0]++;
                this.PopMatrix();
                return;
            }

            UInt32[] lvalold = new UInt32[] { Val[0], Val[1], Val[2] };
            Val[0] = Val[1] = Val[2] = 0;

            // Each line is placed inside the widest line's width by the horizontal anchor; for
            // example, a centred line starts at ox + (w - lineWidth) * 0.5.
            for (int i = 0; i < ptsi; i++)
            {
                Point2d p2d = pts[i];
                if (oala == 1)
                {
                    //中对齐
                    p2d.X = ox + (w - p2d.X) * 0.5;
                }
                else if (oala == 2)
                {
                    p2d.X = ox + (w - p2d.X);
                }
                else
                {
                    p2d.X = ox;
                }
                p2d.Y = p2d.Y + yd;
                pts[i] = p2d;
            }

            // Glyphs are drawn from the first line's start. Each newline shape jumps to the next
            // recorded start and is not drawn.
            ox = pts[0].X;
            oy = pts[0].Y;
            int ptsi2 = 1;
            int val2 = 0;
            //遍历每个形图文字
            for (int i = 0; i < shps.Length; i++)
            {
                ShxShape shp = shps[i];
                if (shp.CharIndex == '\n')
                {
                    //开始新的一行
                    ox = pts[ptsi2].X;
                    oy = pts[ptsi2].Y;
                    ptsi2++;
                    continue;
                }
                //绘制每个形
                shp.PickDraw(this, new Point2d(ox, oy), H, Xz, ref val2);
                // Judged the same way as in DrawString, with the same early exits for a content
                // hit or a failed edge pick.
                if (val2 > 0)   //与多线段相交的线条个数
                {
                    //正好经过线条
                    if (isOK())
                    {
                        if (this.isLselect) lvalold[1]++;
                        else
                        {
                            this.Stop = 1;
                            this.EditBegin(txt, pt, H, A, Xz, alignment);
                            break;
                        }
                    }
                    else
                    {
                        if (this.isLselect) { Stop = -1; break; }
                        lvalold[0]++;
                    }
                }
                // The pen advances after the test, so a break leaves the remaining glyphs undrawn.
                ox += widths[i];
            }
            // Restores the saved tallies, leaving Stop for the caller's isOK.
            Val[0] = lvalold[0];
            Val[1] = lvalold[1];
            Val[2] = lvalold[2];

            this.PopMatrix();
        }

        /// <summary>
        /// Wide PolyPoint outlines go through the base class's DrawPolylineW, with this picker
        /// passed as the target.
        /// </summary>
        public override void DrawPolyline(IList<PolyPoint> ps, double wide, bool close)
        {
            //多段线
            DrawPolylineW(this, ps, wide, close);
        }

        public override void DrawPolyline(IList<Point2d> ps, double wide, bool close)
        {
            // Width is ignored; the outline is tested as a thin polyline.
            DrawPolyline(ps, close);
        }

        public override void DrawPolyline(IList<Point2d> ps, bool close)
        {
            //多段线
            if (ps == null || ps.Count < 2) return;

            // Each segment between projected neighbours adds one LINE tally. pArr keeps the first
            // projected point so that close can add the last-to-first segment; three closed points
            // give three tallies.
            Point3d p3d = ps[0].To3d();
            Point pArr = FormPoint(p3d);
            Point pStart = pArr;

            Point pEnd = new Point();
            for (int i = 1; i < ps.Count; i++)
            {
                Point3d pp3d = ps[i].To3d();
                pEnd = FormPoint(pp3d);
                Int32 val = LINE(pStart, pEnd);
                Val[val]++;
                pStart = pEnd;
            }
            if (close)
            {
                Int32 val = LINE(pStart, pArr);
                Val[val]++;
            }
        }

        public override void DrawPolyline(IList<Point3d> ps, bool close)
        {
            //多段线
            if (ps == null || ps.Count < 2) return;

            // Same as the Point2d overload, but the points are already 3D.
            Point3d p3d = ps[0];
            Point pArr = FormPoint(p3d);
            Point pStart = pArr;

            Point pEnd = new Point();
            for (int i = 1; i < ps.Count; i++)
            {
                Point3d pp3d = ps[i];
                pEnd = FormPoint(pp3d);
                Int32 val = LINE(pStart, pEnd);
                Val[val]++;
                pStart = pEnd;
            }
            if (close)
            {
                Int32 val = LINE(pStart, pArr);
                Val[val]++;
            }
        }

        public override void FillPolyline(IList<Point2d> ps)
        {
            //void 内部填充多段线
            if (ps == null || ps.Count < 3) return;
            // Area picking applies only in content mode with the base class's IsseleFill set;
            // otherwise the area is tested as a closed outline.
            if (IsseleFill && !isLselect)
            {
                Point[] pts = new Point[ps.Count];
                Bounds bd = Bounds.Infinity;
                for (int i = 0; i < ps.Count; i++)
                {
                    pts[i] = FormPoint(ps[i].To3d());
                    bd.Add(pts[i]);
                }
                // A bounds result below 2 is counted at once, without the region test.
                int val = mBound.Intersect(bd);
                if (val < 2)
                {
                    Val[val]++;
                    return;
                }
                // Builds a closed GDI+ path through the projected vertices. Region.IsVisible with
                // the rectangle is true when any part of the pick box lies in the filled area,
                // which adds a result-2 hit; otherwise no tally is added.
                using (GraphicsPath path = new GraphicsPath())
                {
                    for (int i = 1; i < ps.Count; i++)
                    {
                        path.AddLine(pts[i - 1], pts[i]);
                    }
                    path.AddLine(pts[ps.Count - 1], pts[0]);
                    Rectangle rect = new Rectangle(SP.X, SP.Y, EP.X - SP.X, EP.Y - SP.Y);
                    using (Region re = new Region(path))
                    {
                        //判断是否可见
                        if (re.IsVisible(rect))
                            Val[2] += 1;
                    }
                }
                return;
            }
            DrawPolyline(ps, true);
        }

        public override void FillPolyline(IList<Point2d> ps, int type, double zoom)
        {
            // Only hatch types 1 to 3 are handled. Each painter reports segments through fun,
            // which tests them with DrawLine, so each hatch line adds one tally.
            if (!(0 < type && type < 4)) return;

            Func<Point2d, Point2d, bool> fun;
            fun = (p1, p2) =>
            {
                DrawLine(p1, p2);
                return false;
            };

            switch (type)
            {
                case 1:
                    PolylinePainterA.FillPolyline(ps, zoom, fun);
                    break;

                case 2:
                    PolylinePainterB.FillPolyline(ps, zoom, fun);
                    break;

                case 3:
                    PolylinePainterC.FillPolyline(ps, zoom, fun);
                    break;
            }
        }

        public override void FillPolyline(IList<PolyPoint> ps, int type, double zoom)
        {
            if (!(type == 1 || type == 3))
            {
                List<Point2d> ps2 = new List<Point2d>();
                // j trails i and starts at the last vertex, so every vertex pairs with the next
                // one, wrapping round. An empty list adds nothing, and FillPolyline then returns
                // at once. Type 2 hatches the expanded outline; other types fill it.
                for (int i = 0, j = ps.Count - 1; i < ps.Count; j = i++)
                {
                    if (ps[j].C != 0)
                    {
                        Point2d[] aps = Arc2d.AnalysisArc(ps[j].To2d(), ps[i].To2d(), ps[j].C, Geometry.SUBDIVIDE);
                        // When the bulge yields fewer than two points, only the start vertex is
                        // kept, as for a straight side.
                        if (aps == null || aps.Length < 2) ps2.Add(ps[j].To2d());
                        else ps2.AddRange(aps);
                    }
                    else ps2.Add(ps[j].To2d());
                }
                if (type == 2) FillPolyline(ps2, type, zoom); else FillPolyline(ps2);
                return;
            }

            // Types 1 and 3 hatch the PolyPoint outline directly, and each segment is tallied
            // through DrawLine.
            Func<Point2d, Point2d, bool> fun;
            fun = (p1, p2) =>
            {
                DrawLine(p1, p2); return false;
            };
            switch (type)
            {
                case 1:
                    PolylinePainterA.FillPolyline(ps, zoom, fun);
                    break;
                case 2:
                    break;

                case 3:
                    PolylinePainterC.FillPolyline(ps, zoom, fun);
                    break;

            }
        }

        //VGL函数
        #region VGL

        private void _Begin(UInt32 mode)
        {
            // These are the callbacks for VGL.DrawCircle: _Begin starts a primitive, _Vertex2d
            // feeds vertices to MoveTo/LineTo, and _End closes loops.
            _Mode = mode;
            // Each primitive starts its own run of vertices.
            _Points = null;
        }

        private void _Vertex2d(Double x, Double y)
        {
            //func为FormatPoint
            if (_Points == null)
            {
                // The first vertex fills both slots. _Points[0] then stays fixed as the loop start
                // while _Points[1] follows each new vertex.
                _Points = new Point[2];
                _Points[0] = _Points[1] = this.FormPoint(new Point3d(x, y, 0));
                MoveTo(_Points[0]);
            }
            else
            {
                _Points[1] = this.FormPoint(new Point3d(x, y, 0));
                LineTo(_Points[1]);
            }
        }

        private void _End()
        {
            // Only LINE_LOOP primitives get the closing segment back to the first vertex.
            if (_Mode == (UInt32)VGL.PrimitiveType.LINE_LOOP)
                LineTo(_Points[0]);
        }
        #endregion

        /// <summary>
        /// The screen bounds of the four axis-extreme points cull circles away from the box,
        /// counting one miss. Otherwise the outline is traced around the centre in SUBDIVIDE steps
        /// through the VGL callbacks, so its segments go through LineTo and can set Stop.
        /// </summary>
        public override void DrawCircle(Point3d pt, double r)
        {
            //文字包围盒不大于1个像素,返回
            if (BOUND(new Point3d(pt.X + r, pt.Y, 0), new Point3d(pt.X, pt.Y + r, 0), new Point3d(pt.X - r, pt.Y, 0), new Point3d(pt.X, pt.Y - r, 0)) == 0) { Val[0]++; return; }

            this.PushMatrix();
            this.Translated(pt);
            VGL.DrawCircle(r, SUBDIVIDE, _Begin, _Vertex2d, _End);
            this.PopMatrix();
        }

        /// <summary>
        /// Filled circles add nothing to the tallies.
        /// </summary>
        public override void FillCircle(Point3d pt, double r) { }

        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
            // The arc's own bounding box culls it. Otherwise its sampled points are walked with
            // MoveTo/LineTo, which can set Stop as for circles.
            Arc2d arc = new Arc2d(circle.To2d(), startangle, endangle, r);
            Bound2d bd = arc.Bounds();
            //文字包围盒不大于1个像素,返回
            if (BOUND(new Point3d(bd.X1, bd.Y1, 0), new Point3d(bd.X2, bd.Y1, 0), new Point3d(bd.X2, bd.Y2, 0), new Point3d(bd.X1, bd.Y2, 0)) == 0) { Val[0]++; return; }

            Point2d[] ps = Arc2d.AnalysisArc(circle.To2d(), r, startangle, endangle, Geometry.SUBDIVIDE);
            // With fewer than two sampled points there is no segment, so nothing is recorded.
            if (ps == null || ps.Length < 2) return;
            MoveTo(ps[0]);
            for (int i = 1; i < ps.Length; ++i)
                LineTo(ps[i]);
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide)
        {
            //bulge不为0是协调顶点画弧线
            DrawArc(sp, ep, tu);
        }

        public override void DrawArc(Point2d sp, Point2d ep, double tu)
        {
            //先根据向量计算

            Arc2d? arc2D = Arc2d.CreatorArc(sp, ep, tu);
            // When no arc can be made from the bulge, the chord is tested as one straight line.
            if (!arc2D.HasValue) { DrawLine(sp, ep); return; }//说明是直线

            Bound2d bd = arc2D.Value.Bounds();
            //文字包围盒不大于1个像素,返回
            if (BOUND(new Point3d(bd.X1, bd.Y1, 0), new Point3d(bd.X2, bd.Y1, 0), new Point3d(bd.X2, bd.Y2, 0), new Point3d(bd.X1, bd.Y2, 0)) == 0) { Val[0]++; return; }

            Point2d[] ps = Arc2d.AnalysisArc(sp, ep, tu, Geometry.SUBDIVIDE);
            if (ps == null || ps.Length < 2) return;
            MoveTo(ps[0]);
            for (int i = 1; i < ps.Length; ++i)
                LineTo(ps[i]);
        }


        /// <summary>
        /// Cylinders are not picked, and no tally is added.
        /// </summary>
        public override void DrawCylinder(Point3d sp, Point3d ep, double sr, double er) { }

        public override void DrawPolygon(Polygon ps, int mod)
        {
            //与多线段区域的计算方法相似
            Bound2d bd = ps.Bound;
            // Only the polygon's bounding box is tested. Results 0 and 1 are counted, and a result
            // of 2 adds nothing.
            int r = BOUND(new Point3d(bd.X1, bd.Y1, 0), new Point3d(bd.X2, bd.Y1, 0), new Point3d(bd.X2, bd.Y2, 0), new Point3d(bd.X1, bd.Y2, 0));
            //上下左右的点在拾取框内
            if (r != 2) Val[r]++;
        }

        /// <summary>
        /// Polygon lists add no tallies.
        /// </summary>
        public override void DrawPolygonList(PolygonList ps, int mod) { }
    }
}
