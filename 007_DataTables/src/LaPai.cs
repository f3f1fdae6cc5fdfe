using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

namespace liaopai
{
    /// <summary>
    /// One item of a label layout (料牌样式), from its corner Spoint to Epoint. In a style file it is
    /// a line "kind,x1,y1,x2,y2,size,text": S text, T text in its own font size, I image (text = file
    /// under the config folder), L line, R rectangle. Coordinates are in 1/100 inch.
    /// </summary>
    public class LaPaiMember
    {
        public PointF Spoint, Epoint;
        public float Size;
        public string Text = "";

        public float Width { get { return Epoint.X - Spoint.X; } }
        public float Heigth { get { return Epoint.Y - Spoint.Y; } }

        public static LaPaiMember Parse(string line)
        {
            string[] p = line.Split(new[] { ',' }, 7);
            Func<int, float> f = i => float.Parse(p[i], CultureInfo.InvariantCulture);
            LaPaiMember m;
            switch (p[0].Trim())
            {
                case "S": m = new LaPai_String(); break;
                case "T": m = new LaPai_String1(); break;
                case "I": m = new LaPai_Image(); break;
                case "L": m = new LaPai_Line(); break;
                case "R": m = new LaPai_Rectangle(); break;
                default: throw new FormatException("料牌样式: " + line);
            }
            m.Spoint = new PointF(f(1), f(2));
            m.Epoint = new PointF(f(3), f(4));
            m.Size = p.Length > 5 && p[5] != "" ? f(5) : 0;
            m.Text = p.Length > 6 ? p[6] : "";
            return m;
        }

        public string ToLine()
        {
            string kind = this is LaPai_String ? "S" : this is LaPai_String1 ? "T" : this is LaPai_Image ? "I" : this is LaPai_Line ? "L" : "R";
            return string.Join(",", kind, Spoint.X.ToString(CultureInfo.InvariantCulture), Spoint.Y.ToString(CultureInfo.InvariantCulture),
                Epoint.X.ToString(CultureInfo.InvariantCulture), Epoint.Y.ToString(CultureInfo.InvariantCulture),
                Size.ToString(CultureInfo.InvariantCulture), Text);
        }
    }

    /// <summary>A text or a field name (序号, 规格, 图型, 二维码, 条码, ...) filled from the label's row.</summary>
    public class LaPai_String : LaPaiMember { }

    /// <summary>A text in its own font.</summary>
    public class LaPai_String1 : LaPaiMember
    {
        public StringAlignment StringAlignment = StringAlignment.Near;
        public Font Font { get { return new Font("宋体", Size > 0 ? Size : 9f); } }
    }

    public class LaPai_Image : LaPaiMember
    {
        public Image Image;
    }

    public class LaPai_Line : LaPaiMember { }

    public class LaPai_Rectangle : LaPaiMember { }

    /// <summary>Orders items top to bottom, then left to right.</summary>
    public class LaPaiComparer : IComparer<LaPaiMember>
    {
        public int Compare(LaPaiMember a, LaPaiMember b)
        {
            int c = a.Spoint.Y.CompareTo(b.Spoint.Y);
            return c != 0 ? c : a.Spoint.X.CompareTo(b.Spoint.X);
        }
    }
}
