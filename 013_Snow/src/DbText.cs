/*
 * Represents one line of text placed at Pt, with a height, an angle in radians stored in oblique,
 * a horizontal scale and an alignment code. Draw passes these to Geometry.DrawString, and grips,
 * Transform and file I/O move or persist the same fields. The property setters filter input,
 * ignoring blank text, heights under 1, scales not above 0.1 and negative alignments. The
 * constructors, ReceiveInput and the Angle property store whatever they are given.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Snow
{
    public class DbText : Entity, IText
    {
        private Grand.Point3d Pt;
        private string text;
        private double height;
        private double oblique;
        private double xscale;
        private int alignment;

        public DbText(Grand.Point3d sp, string t, double h, int ment, double ob, double xs)
        {
            Pt = sp;
            text = t;
            height = h;
            oblique = ob;
            xscale = xs;
            alignment = ment;
        }

        public DbText()
        {
            Pt = new Grand.Point3d(0d, 0d, 0d);
            text = "";
            // xscale starts at 0 here, a value the XScale setter itself would reject.
            xscale = 0d;
            oblique = 0d;
            height = 0d;
            alignment = 0;
        }

        public override void Draw(Geometry e)
        {
            e.EditText("text");
            e.DrawString(text, Pt, height, oblique, xscale, alignment);
        }

        public override void GetGripPoints(List<Grip> grips)
        {
            grips.Add(new Grip(this, Pt, null));
        }

        public override void MoveGripPoints(Grip g, Grand.Vector3d offset)
        {
            Pt = Pt + offset;
        }

        /// <summary>
        /// Layout after the base data is point, text, height, oblique, xscale, then alignment
        /// written as 16 bits. ReadFiele mirrors this order.
        /// </summary>
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WritePoint3d(Pt);
            f.WriteString(text);
            f.WriteDouble(height);
            f.WriteDouble(oblique);
            f.WriteDouble(xscale);
            f.WriteInt16((short)alignment);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            Pt = f.ReadPoint3d();
            text = f.ReadString();
            height = f.ReadDouble();
            oblique = f.ReadDouble();
            xscale = f.ReadDouble();
            alignment = f.ReadInt16();
        }

        public override bool ReceiveInput(string txt, object data)
        {
            text = txt;
            return true;
        }

        /// <summary>
        /// Only height is scaled by m.Zoom(); xscale is left unchanged.
        /// </summary>
        public override void Transform(Grand.Matrax3d m)
        {
            Pt = Pt.Transform(m);
            oblique = m.TAngle(oblique);
            height *= m.Zoom();
        }

        /// <summary>
        /// Unlike ReceiveInput, this also calls Created() after replacing the text.
        /// </summary>
        public void GetText(string txt)
        {
            text = txt;
            Created();
        }

        public string GetText()
        {
            return text;
        }

        [Browsable(false)]
        public Grand.Point3d Point
        {
            get { return Pt; }
            set { Pt = value; }
        }

        [DisplayName("X")]
        [Category("单行文字")]
        public double X
        {
            get { return Pt.X; }
            set { Pt.X = value; }
        }

        [DisplayName("Y")]
        [Category("单行文字")]
        public double Y
        {
            get { return Pt.Y; }
            set { Pt.Y = value; }
        }

        [Category("单行文字")]
        [DisplayName("内容")]
        public string Text
        {
            get { return text; }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    text = value;
                }
            }
        }

        [Category("单行文字")]
        [EntityAttribute(Matching = true)]
        [DisplayName("高度")]
        public double Height
        {
            get { return height; }
            set
            {
                if (value >= 1d)
                {
                    height = value;
                }
            }
        }

        [Browsable(false)]
        public double Angle
        {
            get { return oblique; }
            set { oblique = value; }
        }

        public double Xscale
        {
            get { return xscale; }
            set
            {
                if (value > 0.1)
                {
                    xscale = value;
                }
            }
        }

        [EntityAttribute(Matching = true)]
        [Category("单行文字")]
        [DisplayName("角度")]
        public int angle
        {
            // Degree view of oblique. The getter truncates toward zero, so 0.5 rad (about 28.6
            // degrees) reads as 28, and the setter converts whole degrees back to radians.
            get { return (int)(oblique / Math.PI * 180d); }
            set { oblique = value / 180d * Math.PI; }
        }

        [EntityAttribute(Matching = true)]
        [Category("单行文字")]
        [DisplayName("缩放")]
        public double XScale
        {
            get { return xscale; }
            set
            {
                if (value > 0.1)
                {
                    xscale = value;
                }
            }
        }

        [EntityAttribute(Matching = true)]
        [Browsable(false)]
        public int Alignment
        {
            get { return alignment; }
            set
            {
                if (value >= 0)
                {
                    alignment = value;
                }
            }
        }

        /// <summary>
        /// Reads the low two bits of alignment as the horizontal mode. Mode 1 returns Pt itself,
        /// mode 0 steps half the string width forward along the text direction, and modes 2 and 3
        /// step half the width backwards. For example, width 40 at angle 0 in mode 0 gives Pt +
        /// (20,0).
        /// </summary>
        public Grand.Point2d MidPoint()
        {
            int horizontal = alignment & 3;
            if (horizontal == 1)
            {
                return Pt.To2d();
            }
            double halfWidth = Geometry.GetStringWidth(text, height, xscale) * 0.5;
            Grand.Vector2d dir = new Grand.Vector2d(Math.Cos(oblique), Math.Sin(oblique));
            if (horizontal == 0)
            {
                return Pt.To2d() + dir * halfWidth;
            }
            return Pt.To2d() - dir * halfWidth;
        }
    }
}
