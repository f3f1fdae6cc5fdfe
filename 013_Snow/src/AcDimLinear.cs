/*
 * A linear dimension entity that measures the distance between two points along a fixed direction.
 * It draws a dimension line, two extension lines, two arrow ticks and a value text. The geometry
 * is kept relative to one anchor: mPoint is the foot on the dimension line under the first
 * measured point, mLen is the signed distance along the angle direction to the second foot, and
 * mStart and mEnd are signed normal offsets from each foot to its measured point. Properties, grip
 * edits and Transform rebuild these values from world points, while Draw and ToText read them with
 * the style from DimType or DimType.Default. Two editor commands collect three points and preview
 * the result through nested jigs.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using Grand;
using System.ComponentModel;

namespace Snow
{
    //线性标注
    public class AcDimLinear : Entity
    {
        //尺寸线的位置
        private Point2d mPoint;
        //尺寸线角度
        private float mAngle;
        //尺寸线的长度
        private double mLen;
        //文本替代
        private string mText;

        //起点，终点的偏移量
        private double mStart;
        private double mEnd;

        //标注类型
        internal string mTypeName;
        /// <summary>
        /// Cached style resolved from mTypeName by the DimType getter; setting DimTypeName clears
        /// it so the next read looks the name up again.
        /// </summary>
        internal DimType mType;
        public AcDimLinear()
        {
        }
        /// <summary>
        /// Projects sp onto the line through pos in the angle direction to get the anchor, then
        /// measures the length and both offsets from it. With angle 0 and normal (0,1), sp (0,0),
        /// ep (100,20) and pos (50,-30), this gives mPoint (0,-30), mLen 100, mStart 30 and mEnd
        /// 50.
        /// </summary>
        public AcDimLinear(double angle, Point2d sp, Point2d ep, Point2d pos)
        {
            Point2d Start = sp;
            Point2d End = ep;
            Point2d Pos = pos;

            mAngle = (float)angle;
            Vector2d dir = new Vector2d(Math.Cos(mAngle), Math.Sin(mAngle));
            Vector2d ndir = dir.Rotate90();


            // Dot product: the signed distance along the direction from pos to the projection of
            // the first point.
            double len = dir * (Start - Pos);
            mPoint = Pos + dir * len;
            mLen = dir * (End - mPoint);

            mStart = ndir * (Start - mPoint);
            mEnd = ndir * (End - mPoint);
        }

        #region 属性

        [DisplayName("文字替代")]
        [Category("图形")]
        public String Text
        {
            get
            {
                if (mText != null)
                    return mText;
                return "";
            }
            set
            {
                // Blank input clears the override so the measured value is shown again; other
                // input is trimmed before it is stored.
                mText = (string.IsNullOrWhiteSpace(value)) ? null : value.Trim();
            }
        }

        [Browsable(false)]
        public Point2d Start
        {
            get
            {
                // Builds the normal directly as (-sin, cos); the first measured point is the
                // anchor moved mStart along it.
                Vector2d ndir = new Vector2d(-Math.Sin(mAngle), Math.Cos(mAngle));

                return mPoint + ndir * mStart;
            }
            // Moves the first measured point but keeps the second foot in place. The anchor slides
            // along the direction by the new point's along-component, and mLen shrinks by the same
            // amount, so mPoint + dir*mLen does not change. With anchor (0,-30), mLen 100 and
            // angle 0, setting (10,0) gives anchor (10,-30), mLen 90 and mStart 30.
            set
            {
                Vector2d dir = new Vector2d(Math.Cos(mAngle), Math.Sin(mAngle));
                Vector2d ndir = dir.Rotate90();

                mStart = ndir * (value - mPoint);

                double len = dir * (value - mPoint);
                mPoint = mPoint + dir * len;
                mLen -= len;

            }
        }

        [Browsable(false)]
        public Point2d End
        {
            get
            {
                // The second foot is the anchor plus mLen along the direction; the measured end
                // point lies mEnd along the normal from that foot.
                Vector2d dir = new Vector2d(Math.Cos(mAngle), Math.Sin(mAngle));

                Point2d pt2 = mPoint + dir * mLen;


                dir = dir.Rotate90();

                return pt2 + dir * mEnd;
            }

            set
            {
                // Both values are measured from the unchanged anchor, so the first measured point
                // and the dimension line stay where they are.
                Vector2d dir = new Vector2d(Math.Cos(mAngle), Math.Sin(mAngle));
                Vector2d ndir = dir.Rotate90();

                mEnd = ndir * (value - mPoint);
                mLen = dir * (value - mPoint);
            }
        }


        [TypeConverter(typeof(DimTypeConverter))]
        [Browsable(true)]
        [Category("图形")]
        [DisplayName("样式")]
        [Entity(Matching = true)]
        public String DimTypeName
        {
            get
            {
                if (mTypeName != null)
                    return mTypeName;
                return "";
            }
            set
            {
                bool n = string.IsNullOrWhiteSpace(value);
                mTypeName = (n) ? null : value;
                if ((!n) && mTypeName[0] == '\u0082')
                    mTypeName = null;
                mType = null;//复位
            }
        }

        [Browsable(false)]
        public DimType DimType
        {
            // Resolves lazily: first the cached style, then the SnowDraw document's DimTypeS table
            // by name. A failed lookup is not cached, so it is retried on every read. The getter
            // returns null for no name, a document that is not SnowDraw, or an unknown name.
            get
            {
                if (mType != null)
                    return mType;
                if (mTypeName == null)
                    return null;
                if (doc != null && doc is SnowDraw)
                {
                    SnowDraw sd = doc as SnowDraw;
                    if (sd.DimTypeS.ContainsKey(mTypeName))
                    {
                        mType = sd.DimTypeS[mTypeName];
                        return mType;
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// 把图形尺寸值转换为实际样式的比例值
        /// </summary>
        [Category("图形"), DisplayName("比例")]
        public double Proportion
        {
            get
            {
                DimType ds = DimType;
                // Without a resolved style the scale is 1, so the shown value equals the drawn
                // length.
                if (ds == null)
                    return 1;
                return ds.Proportion;
            }
        }
        #endregion

        #region 实体方法
        public override void Draw(Geometry g)
        {
            DimType ds = DimType;
            if (ds == null)
                ds = Snow.DimType.Default;

            Vector2d dir = new Vector2d(Math.Cos(mAngle), Math.Sin(mAngle));
            Vector2d ndir = dir.Rotate90();

            //绘制线
            Point2d pt2 = mPoint + dir * mLen;
            // Extends the line past each foot by LineLen, and the sign of mLen flips the extension
            // so it always points outward. With mLen -100 and LineLen 5, the line runs from 5
            // units past the anchor to 5 units past the second foot.
            Vector2d jv = dir * (ds.LineLen * (mLen < 0.0 ? -1 : 1));
            g.DrawLine(mPoint - jv, pt2 + jv);

            // The extension line runs from the first foot toward the measured point and stops
            // StartOff short of it. When the point is within StartOff of the dimension line, it
            // starts at the foot. startB overshoots by BorderLen on the side away from the
            // measured point. With mStart 30, StartOff 2 and BorderLen 3, the line spans normal
            // offsets 28 to -3.
            Point2d startA = (Math.Abs(mStart) <= ds.StartOff) ? mPoint : mPoint + ndir * (mStart + (mStart < 0.0 ? ds.StartOff : -ds.StartOff));
            Point2d startB = mPoint + ndir * ((mStart < 0.0) ? ds.BorderLen : -ds.BorderLen);
            g.DrawLine(startA, startB);
            // Same rule for the second extension line, using mEnd and the second foot.
            Point2d endA = (Math.Abs(mEnd) <= ds.StartOff) ? pt2 : pt2 + ndir * (mEnd + (mEnd < 0.0 ? ds.StartOff : -ds.StartOff));
            Point2d endB = pt2 + ndir * ((mEnd < 0.0) ? ds.BorderLen : -ds.BorderLen);
            g.DrawLine(endA, endB);

            //修改箭头颜色
            if (!ds.ArrowColor.IsEmpty)
                g.SetColor(ds.ArrowColor);


            //画箭头
            Vector2d av = ((dir + ndir) * 0.7) * ds.ArrowSize;
            // Each arrow is one short diagonal stroke through its foot along dir+ndir, with its
            // length set by ArrowSize.
            g.DrawLine(mPoint - av, mPoint + av, 20, 20);
            g.DrawLine(pt2 - av, pt2 + av, 20, 20);

            // Restores the entity colour only when the arrow colour replaced it.
            if (!ds.ArrowColor.IsEmpty)
                g.SetColor(Color);

            //修改文本颜色
            if (!ds.TextColor.IsEmpty)
                g.SetColor(ds.TextColor);

            //绘制文字
            Point2d tp = mPoint + dir * (mLen * 0.5);
            double a = mAngle;
            // For angles in this open range, the text turns half a turn and moves to the other
            // side of the line so it does not read upside down. Because of the 0.01π margin, an
            // angle of exactly 0.5π is not flipped, while exactly 1.5π is.
            if (a > (Math.PI * 0.5 + Math.PI * 0.01) && a < (Math.PI * 1.5 + Math.PI * 0.01))
            {
                a -= Math.PI;
                tp -= ndir * ds.TextOff; //偏移
            }
            else
                tp += ndir * ds.TextOff; //偏移

            //获取实际尺寸值
            string str = (mText == null) ? Math.Round(Math.Abs(mLen) * ds.Proportion).ToString() : mText;
            // Alignment 1 is the code that AcText.MidPoint treats as centred, so the value is
            // centred on tp.
            g.DrawString(str, tp.To3d(), ds.TextHeight, a, ds.Xz, 1);
        }

        /// <summary>
        /// After the base record comes version byte 1, then the anchor, the angle as a float, the
        /// length and the two offsets. The override text and style name follow as UTF-8. ReadFiele
        /// reads them in the same order.
        /// </summary>
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteByte(1);


            f.WritePoint2d(mPoint);
            f.WriteFloat(mAngle);
            f.WriteDouble(mLen);
            f.WriteDouble(mStart);
            f.WriteDouble(mEnd);

            f.WriteText(mText, Encoding.UTF8);
            f.WriteText(mTypeName, Encoding.UTF8);

        }
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            // The version byte decides whether a style name follows; a record with version 0
            // carries none.
            int n = f.ReadByte();

            mPoint = f.ReadPoint2d();
            mAngle = f.ReadFloat();
            mLen = f.ReadDouble();
            mStart = f.ReadDouble();
            mEnd = f.ReadDouble();

            // Goes through the Text property, so blank text becomes null and other text is
            // trimmed.
            Text = f.ReadText(Encoding.UTF8);
            mTypeName = null;
            if (n > 0)
            {
                string s = f.ReadText(Encoding.UTF8);
                // An empty stored name also means no style.
                if (s != "")
                    mTypeName = s;
            }
        }
        /// <summary>
        /// Grip data 0 and 1 are the two feet on the dimension line, and 2 and 3 are the measured
        /// points; MoveGripPoints switches on these numbers.
        /// </summary>
        public override void GetGripPoints(List<Grip> gs)
        {
            Vector2d dir = new Vector2d(Math.Cos(mAngle), Math.Sin(mAngle));
            Vector2d ndir = dir.Rotate90();

            Point2d pt2 = mPoint + dir * mLen;
            Point2d spa = mPoint + ndir * mStart;
            Point2d spb = pt2 + ndir * mEnd;

            gs.Add(new Grip(mPoint, 0));
            gs.Add(new Grip(pt2, 1));
            gs.Add(new Grip(spa, 2));
            gs.Add(new Grip(spb, 3));
        }
        /// <summary>
        /// Uses the grip's V as the displacement; each branch keeps the points that are not dragged
        /// fixed in the world.
        /// </summary>
        public override void MoveGripPoints(Grip gp, Vector3d offset)
        {
            int n = (int)gp.Data;

            Vector2d dir = new Vector2d(Math.Cos(mAngle), Math.Sin(mAngle));
            Vector2d ndir = dir.Rotate90();

            Point2d spa = mPoint + ndir * mStart;
            Point2d pt2 = mPoint + dir * mLen;
            Point2d spb = pt2 + ndir * mEnd;


            // Dragging the first foot moves the dimension line parallel to itself. The new anchor
            // is the dragged point projected onto the first extension line, and mStart is the way
            // back to the measured point. mEnd is recomputed so the second measured point stays
            // put.
            if (n == 0)//点1
            {
                Point2d tp = mPoint + gp.V;

                //投影点
                double len = ndir * (tp - spa);
                mPoint = spa + ndir * len;
                mStart = -len;



                mEnd = ndir * (spb - (mPoint + dir * mLen));


            }
            else if (n == 1)//点2
            {
                // Dragging the second foot also shifts the whole line along the normal. mStart is
                // reduced by the same shift, so the first measured point stays fixed.
                pt2 += gp.V;

                //投影点
                double len = ndir * (pt2 - mPoint);
                mPoint += ndir * len;
                mStart -= len;


                mEnd = ndir * (spb - (mPoint + dir * mLen));

            }
            else if (n == 2)//点3
            {
                // Works like the Start setter: the anchor slides along the direction and mLen
                // absorbs the change, so the second foot does not move.
                spa += gp.V;
                mStart = ndir * (spa - mPoint);

                double len = dir * (spa - mPoint);
                mPoint += dir * len;
                mLen -= len;



            }
            else if (n == 3)//点4
            {
                // Works like the End setter: only the end offset and the length change.
                spb += gp.V;
                mEnd = ndir * (spb - mPoint);


                double len = dir * (spb - mPoint);
                mLen = len;


            }
        }

        /// <summary>
        /// 格式化缩放，旋转
        /// </summary>
        /// <param name="m"></param>
        public override void Transform(Matrax3d m)
        {
            // Start and End are read before mPoint and mAngle change, because both are computed
            // from them.
            Point2d sp = m * Start;
            Point2d ep = m * End;
            mPoint = m * mPoint;
            mAngle = (float)m.TAngle(mAngle);
            Vector2d dir = new Vector2d(Math.Cos(mAngle), Math.Sin(mAngle));
            Vector2d ndir = dir.Rotate90();
            // Slides the transformed anchor along the new direction until it lines up with the
            // transformed first point, then measures the length and offsets again from it.
            mPoint = mPoint + dir * (dir * (sp - mPoint));
            mLen = dir * (ep - mPoint);
            mStart = ndir * (sp - mPoint);
            mEnd = ndir * (ep - mPoint);
        }

        #endregion

        /// <summary>
        /// 把标注转换为文本并匹配位置
        /// </summary>
        /// <returns></returns>
        public AcText ToText()
        {
            // Uses the same position, rotation, width scale, centred alignment and text as Draw,
            // so the AcText lands where the drawn value was.
            DimType ds = DimType;
            if (ds == null)
                ds = Snow.DimType.Default;

            Vector2d dir = new Vector2d(Math.Cos(mAngle), Math.Sin(mAngle));
            Vector2d ndir = dir.Rotate90();
            Point2d tp = mPoint + dir * (mLen * 0.5);
            double a = mAngle;
            if (a > (Math.PI * 0.5 + Math.PI * 0.01) && a < (Math.PI * 1.5 + Math.PI * 0.01))
            {
                a -= Math.PI;
                tp -= ndir * ds.TextOff; //偏移
            }
            else
                tp += ndir * ds.TextOff; //偏移

            //获取实际尺寸值
            string str = (mText == null) ? Math.Round(Math.Abs(mLen) * ds.Proportion).ToString() : mText;
            return new AcText(str, tp.To3d(), ds.TextHeight) { Alignment = 1, Xscale = ds.Xz, Angle = a };
        }

        /// <summary>
        /// 绘制线性标注
        /// </summary>
        /// <param name="t"></param>
        internal static void _DrawDimLinear(Editor t)
        {
            // Asks for the two measured points, then the line position. The second prompt shows a
            // rubber line, and the third previews the dimension through DrawDimLinearJig. The
            // entity comes from the jig's Creator, so it uses the direction the preview last
            // chose.
            PromptPointResult pr = t.GetPoint("指定起点");
            if (pr.Status != PromptStatus.OK)
                return;
            t.StartRecord();//开始记录

            PromptPointResult pr2 = t.GetPoint("指定终点", new RubberLineJig(null, pr.Value));
            if (pr2.Status != PromptStatus.OK)
                return;

            DrawDimLinearJig jig = new DrawDimLinearJig(pr.Value.To2d(), pr2.Value.To2d());
            PromptPointResult pr3 = t.GetPoint("指定尺寸线位置", jig);
            if (pr3.Status != PromptStatus.OK)
                return;

            AcDimLinear al = jig.Creator(pr.Value.To2d(), pr2.Value.To2d(), pr3.Value.To2d());

            t.AddEntity(al, true);

            t.EndRecord();
        }
        /// <summary>
        /// Uses the same three prompts, but DrawMeasureJig may return an aligned dimension instead
        /// of a linear one, so the result is typed as Entity.
        /// </summary>
        internal static void _DrawMeasure(Editor t)
        {

            PromptPointResult pr = t.GetPoint("指定起点");
            if (pr.Status != PromptStatus.OK)
                return;
            t.StartRecord();//开始记录

            PromptPointResult pr2 = t.GetPoint("指定终点", new RubberLineJig(null, pr.Value));
            if (pr2.Status != PromptStatus.OK)
                return;

            DrawMeasureJig jig = new DrawMeasureJig(pr.Value.To2d(), pr2.Value.To2d());
            PromptPointResult pr3 = t.GetPoint("指定尺寸线位置", jig);
            if (pr3.Status != PromptStatus.OK)
                return;

            Entity el = jig.Creator(pr.Value.To2d(), pr2.Value.To2d(), pr3.Value.To2d());

            t.AddEntity(el, true);

            t.EndRecord();
        }


        /// <summary>
        /// 绘制线性标注的拖动算法
        /// </summary>
        private class DrawDimLinearJig : DrawJig
        {
            public DrawDimLinearJig(Point2d pt1, Point2d pt2)
            {
                Pt1 = pt1;
                Pt2 = pt2;
                // The field initializer first sets a horizontal direction; the constructor
                // switches to vertical when the points are within 1 unit in X.
                if (Math.Abs(pt1.X - pt2.X) <= 1)
                    V = new Vector2d(0, 1);
                B = new Bound2d(pt1, pt2);
            }
            internal Point2d Pt1;
            internal Point2d Pt2;
            internal Vector2d V = new Vector2d(1, 0);
            internal Bound2d B = new Bound2d();
            public override void WorldDraw(Point3d pt, Geometry g)
            {
                // A cursor above or below the points' box, within its X span, picks a horizontal
                // dimension. A cursor left or right of the box, within its Y span, picks a
                // vertical one. Elsewhere V keeps its earlier value, and because V is a field, the
                // choice carries over to later frames and to Creator.
                if (pt.X >= B.X1 && pt.X <= B.X2)
                    if (pt.Y < B.Y1 || pt.Y > B.Y2)
                        V = new Vector2d(1, 0);
                if (pt.Y >= B.Y1 && pt.Y <= B.Y2)
                    if (pt.X < B.X1 || pt.X > B.X2)
                        V = new Vector2d(0, 1);

                g.SetColor(Color.White);

                AcDimLinear al = Creator(Pt1, Pt2, pt.To2d());
                al.Draw(g);
            }

            internal AcDimLinear Creator(Point2d pt1, Point2d pt2, Point2d pt3)
            {
                return new AcDimLinear(V.Angle(), pt1, pt2, pt3);
            }
        }
        /// <summary>
        /// 对齐度量拖动算法对象
        /// </summary>
        private class DrawMeasureJig : DrawJig
        {
            public DrawMeasureJig(Point2d pt1, Point2d pt2)
            {
                Pt1 = pt1;
                Pt2 = pt2;
            }
            internal Point2d Pt1;
            internal Point2d Pt2;
            public override void WorldDraw(Point3d pt, Geometry g)
            {
                Entity el = Creator(Pt1, Pt2, pt.To2d());
                g.SetColor(el.Color);
                el.Draw(g);
            }

            /// <summary>
            /// Chooses the direction again on each call, without keeping state. Inside the box it
            /// makes an aligned dimension. Outside, the same above/below and left/right rules as
            /// DrawDimLinearJig pick horizontal or vertical, and corner positions keep the default
            /// from the X distance of the two points.
            /// </summary>
            internal Entity Creator(Point2d pt1, Point2d pt2, Point2d pt3)
            {
                Bound2d lb = new Bound2d(pt1, pt2);
                if (lb.Contain(pt3))//在包围盒中,实际是垂直，水平线
                {
                    return new AcDimAligned(pt1, pt2, pt3);
                }
                else
                {
                    Vector2d V = new Vector2d(1, 0);
                    if (Math.Abs(pt1.X - pt2.X) <= 1)
                        V = new Vector2d(0, 1);
                    if (pt3.X >= lb.X1 && pt3.X <= lb.X2)
                        if (pt3.Y < lb.Y1 || pt3.Y > lb.Y2)
                            V = new Vector2d(1, 0);
                    if (pt3.Y >= lb.Y1 && pt3.Y <= lb.Y2)
                        if (pt3.X < lb.X1 || pt3.X > lb.X2)
                            V = new Vector2d(0, 1);
                    return new AcDimLinear(V.Angle(), pt1, pt2, pt3);
                }
            }
        }
    }
}
