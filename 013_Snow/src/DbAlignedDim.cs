/*
 * Aligned dimension entity: it stores the two measured points, a text template, a style name and
 * the offset of the dimension line. It draws through Geometry.DrawAlignedDim, and the first "<>"
 * in the text is replaced by the rounded length. Three grips move the start, the end and the
 * dimension line. Dragging the dimension line grip is turned back into a new LineOff. WriteFiele
 * and ReadFiele must keep the same field order after the base entity data.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using Grand;


namespace Snow
{
    /// <summary>
    /// 对齐标注
    /// 要绘制的尺寸所在线条的任意一个端点
    /// 第二个点 【尺寸线位置】
    /// 尺寸文字中的 &lt;&gt; 会被替换为长度值
    /// </summary>
    [Obsolete("改用 AcDimAligned")]
    public class DbAlignedDim : Entity
    {
        /// <summary>
        /// The measured points; Length, the grips and Draw all work from the vector EndPoint -
        /// StartPoint.
        /// </summary>
        public Point2d StartPoint;
        public Point2d EndPoint;
        public string TypeName;

        /// <summary>
        /// 文字替代
        /// </summary>        
        [Category("对齐标注")]
        [DisplayName("文字替代")]
        public string TextString
        {
            get
            {
                return Text;
            }
            set
            {
                Text = value;
            }
        }
        public string Text;

        /// <summary>
        /// Signed offset of the dimension line from the measured segment; a new dimension starts at
        /// 400.
        /// </summary>
        public double LineOff;//尺寸线到图形的距离

        /// <summary>
        /// 长度 double
        /// </summary>
        [Category("对齐标注")]
        [DisplayName("值")]
        public double Length
        {
            get
            {
                // Math.Round with no mode rounds halves to even, so a length of 2.5 shows as 2 and
                // 3.5 as 4.
                return Math.Round((EndPoint - StartPoint).Length(), 0);
            }
        }


        /// <summary>
        /// Text and TypeName start as null, which Draw treats as no text template.
        /// </summary>
        public DbAlignedDim(Point2d sp, Point2d ep)
        {
            StartPoint = sp;
            EndPoint = ep;
            Text = null;
            LineOff = 400;
            TypeName = null;
        }
        public DbAlignedDim()
        {
        }

        /// <summary>
        /// Builds the shown text without touching Text itself: only the first "&lt;&gt;" is
        /// replaced, and null or empty Text is passed on unchanged.
        /// </summary>
        public override void Draw(Geometry e)
        {
            var t = Text;
            if (!string.IsNullOrEmpty(Text))
            {
                // The bound stops one short of the end so that Text[i + 1] stays in range; for
                // "L=<>mm" from (0,0) to (3000,4000) the result is "L=5000mm".
                for (int i = 0; i < Text.Length - 1; i++)
                {
                    if (Text[i] == '<' && Text[i + 1] == '>')
                    {
                        double d = Length;
                        t = Text.Remove(i, 2).Insert(i, d.ToString());
                        break;
                    }
                }
            }
            // DrawAlignedDim takes the start point and the offset to the end; locals are passed by
            // ref so the stored fields are never handed out.
            var sp = StartPoint;
            var ep = (EndPoint - StartPoint);
            Geometry.DrawAlignedDim(e, ref sp, ref ep, TypeName, t, LineOff);
        }

        /// <summary>
        ///编辑点
        /// </summary>
        public override void GetGripPoints(List<Grip> grips)
        {
            // Grip Data values 0, 1 and 2 are the indices MoveGripPoints switches on; the order
            // here must stay in step with it.
            var p1 = StartPoint.To3d();
            grips.Add(new Grip(this, p1, 0));//起点
            var p2 = EndPoint.To3d();
            grips.Add(new Grip(this, p2, 1));//终点

            var s = EndPoint - StartPoint;
            var n = s.Normal();
            var s2 = s * 0.5;
            var p = StartPoint + s2;
            // The third grip sits over the chord midpoint, pushed sideways along the perpendicular
            // by LineOff, with the side decided by Geometry.Reading(n).
            var s3 = n.Rotate90() * LineOff * Geometry.Reading(n);
            var c = (p + s3).To3d();
            grips.Add(new Grip(this, c, 2));//尺寸线
        }
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            // Dragging the start or end grip moves only that point, so LineOff stays fixed and the
            // dimension line follows the segment.
            int i = (int)g.Data;
            if (i == 0)
            {
                var sp = StartPoint + offset;
                StartPoint = sp;//起点
            }
            else if (i == 1)
            {
                var ep = EndPoint + offset;
                EndPoint = ep;//终点
            }
            else if (i == 2)
            {
                //求得映射
                var n = (EndPoint - StartPoint).Normal();//起点的单位法向量
                var r90 = n.Rotate90();
                var mid = (EndPoint - StartPoint) * 0.5; //两点的中间线段
                var mp = StartPoint + mid;//两点的中点
                var ml = r90 * LineOff * Geometry.Reading(n);
                mp += ml;
                mp += offset;//goto 当前的点
                //反向映射
                var xl = mp - StartPoint;
                // The scalar product with the perpendicular r90 keeps only the sideways part of
                // the drag, so sliding the grip along the measured line does not change LineOff.
                LineOff = r90 * xl * Geometry.Reading(n);
            }
        }//end 编辑点

        /// <summary>
        /// Layout after the base data: an Int16 0, LineOff, StartPoint, EndPoint, Text, TypeName;
        /// ReadFiele reads them back in exactly this order.
        /// </summary>
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteInt16(0);
            f.WriteDouble(LineOff);
            f.WritePoint2d(StartPoint);
            f.WritePoint2d(EndPoint);
            f.WriteString(Text);
            f.WriteString(TypeName);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            // This reads back the Int16 written as 0 by WriteFiele and has to be consumed to keep
            // the later reads aligned.
            var dim = f.ReadInt16();
            LineOff = f.ReadDouble();
            StartPoint = f.ReadPoint2d();
            EndPoint = f.ReadPoint2d();
            Text = f.ReadString();
            TypeName = f.ReadString();
        }

        /// <summary>
        /// Only the two measured points go through the matrix.
        /// </summary>
        public override void Transform(Matrax3d m)
        {
            var sp = StartPoint.Transform(m);
            StartPoint = sp;
            var ep = EndPoint.Transform(m);
            EndPoint = ep;
        }


    }//end DbAlignedDim
}
