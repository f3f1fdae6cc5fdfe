/*
 * Holds a linear dimension that measures the distance between StartPoint and EndPoint along the
 * direction given by rotating the X axis by Angle; FangPoint places the dimension line. Draw puts
 * the measured Length into the first "<>" of Text before passing everything to
 * Geometry.DrawRotatedDim. Grips 0 and 1 move the measured points. Grip 2 sits at the middle of
 * the dimension line and moves FangPoint.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Snow
{
    [Obsolete("改用 AcDimLinear")]
    public class DbRotatedDim : Entity
    {
        public Grand.Point2d StartPoint;
        public Grand.Point2d EndPoint;
        public Grand.Point2d FangPoint;
        public string TypeName;
        public string Text;
        public double Angle;

        public DbRotatedDim(Grand.Point2d sp, Grand.Point2d ep)
        {
            StartPoint = sp;
            EndPoint = ep;
            FangPoint = sp;
            Angle = 0d;
        }

        public DbRotatedDim()
        {
            Angle = 0d;
        }

        public override void Draw(Geometry e)
        {
            // Only the first "<>" pair is replaced. For example, Text "L=<>mm" with Length 1200
            // draws "L=1200mm". A null or empty Text is passed on unchanged.
            string txt = Text;
            if (!string.IsNullOrEmpty(Text))
            {
                for (int i = 0; i < Text.Length - 1; i++)
                {
                    if (Text[i] == '<' && Text[i + 1] == '>')
                    {
                        txt = Text.Remove(i, 2).Insert(i, Length.ToString());
                        break;
                    }
                }
            }
            Geometry.DrawRotatedDim(e, TypeName, StartPoint, EndPoint, FangPoint, txt, Angle);
        }

        public override void GetGripPoints(List<Grip> grips)
        {
            grips.Add(new Grip(this, StartPoint.To3d(), 0));
            grips.Add(new Grip(this, EndPoint.To3d(), 1));
            grips.Add(new Grip(this, DimLineMidPoint().To3d(), 2));
        }

        public override void MoveGripPoints(Grip g, Grand.Vector3d offset)
        {
            int index = (int)g.Data;
            if (index == 0)
            {
                StartPoint = StartPoint + offset;
                return;
            }
            if (index == 1)
            {
                EndPoint = EndPoint + offset;
                return;
            }
            if (index == 2)
            {
                // FangPoint is first reset to the current midpoint and then offset, so the
                // dimension line passes through the grip's new position.
                FangPoint = DimLineMidPoint() + offset;
            }
        }

        /// <summary>
        /// Projects both measured points onto the line through FangPoint along the Angle direction
        /// and returns the middle of the two projections.
        /// </summary>
        private Grand.Point2d DimLineMidPoint()
        {
            Grand.Vector2d dir = new Grand.Vector2d(1d, 0d).Rotate(Angle);
            Grand.Line2d line = new Grand.Line2d(FangPoint, dir);
            Grand.Point2d lineSP = line.LatelyPoint(StartPoint);
            Grand.Point2d lineEP = line.LatelyPoint(EndPoint);
            Grand.Vector2d half = (lineEP - lineSP) * 0.5;
            return lineSP + half;
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            // A 16-bit 0 precedes the fields. ReadFiele reads and discards it, then reads the rest
            // in the same order.
            f.WriteInt16((short)0);
            f.WriteDouble(Angle);
            f.WritePoint2d(StartPoint);
            f.WritePoint2d(EndPoint);
            f.WritePoint2d(FangPoint);
            f.WriteString(Text);
            f.WriteString(TypeName);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            f.ReadInt16();
            Angle = f.ReadDouble();
            StartPoint = f.ReadPoint2d();
            EndPoint = f.ReadPoint2d();
            FangPoint = f.ReadPoint2d();
            Text = f.ReadString();
            TypeName = f.ReadString();
        }

        public override void Transform(Grand.Matrax3d m)
        {
            StartPoint = StartPoint.Transform(m);
            EndPoint = EndPoint.Transform(m);
            FangPoint = FangPoint.Transform(m);
            Angle = m.TAngle(Angle);
        }

        [Category("旋转标注")]
        [DisplayName("值")]
        public double Length
        {
            // Projects EndPoint-StartPoint onto the unit direction of Angle, takes the absolute
            // value and rounds it to a whole number. For example, Angle 0 with points (0,0) and
            // (1234.6,500) gives 1235.
            get
            {
                Grand.Vector2d dir = new Grand.Vector2d(1d, 0d).Rotate(Angle);
                Grand.Vector2d span = EndPoint - StartPoint;
                return Math.Round(Math.Abs(dir * span), 0);
            }
        }

        [DisplayName("文字替代")]
        [Category("旋转标注")]
        public string TextString
        {
            get { return Text; }
            set { Text = value; }
        }
    }
}
