/*
 * Single-line text holding a string, a 3D insertion point, height, rotation, width scale and an
 * alignment code, all drawn through Geometry.DrawString. AcMText reuses every field and the file
 * format, and only draws through DrawMString. The setters clamp height and width scale, but
 * ReadFiele assigns the fields directly. MidPoint combines the low two bits of the alignment with
 * the measured string width to find the text centre.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;
using Grand;

namespace Snow
{
    /// <summary>
    /// 单行文字显示
    /// </summary>
    public class AcText : Entity, IText
    {
        private string mText;
        private Point3d mPoint;
        private float mHeight;//文字高度

        private float mRotation;//文字的旋转角度
        private float mXscale = 1;//宽度比例
        private byte mAlignment;//对齐方式

        public AcText()
        {
        }
        public AcText(string txt, Point3d pt, double h)
        {
            mText = txt;
            mPoint = pt;
            Height = h;

            mAlignment = (byte)0;//底端，左对齐

        }
        #region 属性定义
        [Category("单行文字"), DisplayName("文本")]
        public string Text
        {
            get { return mText; }
            set { mText = value; }
        }
        [Category("单行文字"), DisplayName("插入点")]
        public Point3d Point
        {
            get { return mPoint; }
            set { mPoint = value; }
        }

        /// <summary>
        /// 文本高度
        /// </summary>
        [Category("单行文字"), Entity(Matching = true), DisplayName("高度")]
        public double Height
        {
            get { return mHeight; }
            // Stores the absolute value, so a height of -5 becomes 5.
            set { mHeight = (float)(Math.Max(0, Math.Abs(value))); }
        }
        /// <summary>
        /// 旋转角度
        /// </summary>
        [Browsable(false)]
        public double Angle
        {
            get { return mRotation; }
            set { this.mRotation = (float)(value); }
        }
        /// <summary>
        /// 宽度比例
        /// </summary>
        [Category("单行文字"), Entity(Matching = true), DisplayName("宽度比")]
        public double Xscale
        {
            // Reads back rounded to one decimal. The setter clamps to 0.1–2, so 0.05 is stored as
            // 0.1 and 3 as 2.
            get { return Math.Round(mXscale, 1); }
            set
            {
                if (value < 0.1)
                    value = 0.1;
                else if (value > 2)
                    value = 2;
                this.mXscale = (float)(value);
            }
        }
        /// <summary>
        /// 文本对齐方式
        /// </summary>
        [DisplayName("对齐方式"), Category("单行文字"), Entity(Matching = true)]
        public int Alignment
        {
            get { return mAlignment; }
            // Stored as a byte, so only values 0–255 are kept unchanged.
            set { mAlignment = (byte)value; }
        }
        #endregion

        #region 对象方法
        public override void Draw(Geometry g)
        {
            g.EditText(0);
            g.DrawString(mText, mPoint, mHeight, mRotation, mXscale, mAlignment);
        }

        public override bool ReceiveInput(string txt, object data)
        {
            mText = txt;
            return true;
        }
        public override void GetGripPoints(List<Grip> gs)
        {
            gs.Add(new Grip(mPoint, 0));
        }
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            // The single grip is the insertion point, and it moves by the grip's V.
            mPoint += g.V;
        }
        public override void WriteFiele(SnowFile f)
        {
            // After the base record come version byte 0, the UTF-8 text, point, height, rotation,
            // width scale and alignment byte; ReadFiele reads them in the same order.
            base.WriteFiele(f);
            f.WriteByte(0);
            f.WriteText(mText, Encoding.UTF8);
            f.WritePoint3d(mPoint);
            f.WriteFloat(mHeight);
            f.WriteFloat(mRotation);
            f.WriteFloat(mXscale);
            f.WriteByte(mAlignment);
        }
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            int n = f.ReadByte();

            mText = f.ReadText(Encoding.UTF8);
            mPoint = f.ReadPoint3d();
            mHeight = f.ReadFloat();
            mRotation = f.ReadFloat();
            mXscale = f.ReadFloat();
            mAlignment = (byte)f.ReadByte();
        }
        /// <summary>
        /// 格式化缩放，旋转
        /// </summary>
        /// <param name="m"></param>
        public override void Transform(Matrax3d m)
        {
            mPoint = m * mPoint;
            mRotation = (float)m.TAngle(mRotation);
            // Height scales with the matrix zoom, while the width scale stays the same.
            mHeight = (float)(mHeight * m.Zoom());
        }
        #endregion
        /// <summary>
        /// 获取文字的中心坐标
        /// </summary>
        /// <returns></returns>
        public Point2d MidPoint()
        {
            // The low two bits choose the horizontal anchor. Code 1 is already centred. Code 0 is
            // left-anchored, so the centre lies half the string width forward along the angle.
            // Codes 2 and 3 go half the width back.
            int al = Alignment & 3;
            if (al == 1)//中间
                return Point.To2d();
            //求文字宽度
            double w = Geometry.GetStringWidth(Text, Height, Xscale) * 0.5;

            Vector2d dir = new Vector2d(Angle);
            if (al == 0)//左端
            {
                Vector2d kv = dir * w;
                return Point.To2d() + kv;
            }
            else//右端
            {
                Vector2d kv = dir * w;
                return Point.To2d() - kv;
            }

        }
    }
    /// <summary>
    /// 多段文本
    /// </summary>
    public class AcMText : AcText, IText
    {
        public AcMText()

        {
        }
        public AcMText(string txt, Point3d pt, double h)
            : base(txt, pt, h)
        {

        }
        /// <summary>
        /// Draws with DrawMString; every other member is inherited from AcText.
        /// </summary>
        public override void Draw(Geometry g)
        {
            g.EditText(0);
            g.DrawMString(Text, Point, Height, Angle, Xscale, Alignment);
        }
    }
}
