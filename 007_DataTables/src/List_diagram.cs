using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;

namespace Ediagram
{
    /// <summary>One stroke of a bar sketch, with the length written beside it.</summary>
    public class DiagramLine
    {
        public float Pen { get; set; }
        public float X1 { get; set; }
        public float Y1 { get; set; }
        public float X2 { get; set; }
        public float Y2 { get; set; }
        public string Text { get; set; }
    }

    /// <summary>
    /// A rebar sketch (简图): its strokes as JSON, stored as bytes behind the version byte 42 (up to
    /// a 0 byte, after which a row's properties may follow, see RowProp). Numeric
    /// stroke texts are lengths in mm, shown in the list's length unit.
    /// </summary>
    public class List_diagram
    {
        const byte Version = 42;
        const int Margin = 10;
        static int danwei = 1, quzheng = 0;
        public List<DiagramLine> Lines = new List<DiagramLine>();
        double bili = 1;

        /// <summary>Sets the length unit (mm per shown unit) and the rounding step of the shown lengths.</summary>
        public static void SetDanwei(int xs, int qz, bool yd)
        {
            danwei = Math.Max(xs, 1);
            quzheng = qz;
        }

        public static List_diagram ExceltoJiantu(string json)
        {
            return new List_diagram { Lines = new JavaScriptSerializer().Deserialize<List<DiagramLine>>(json) };
        }

        public static List_diagram ExRead(byte[] data)
        {
            if (data.Length == 0 || data[0] != Version)
                throw new FormatException("简图版本错误");
            int end = Array.IndexOf(data, (byte)0, 1);
            return ExceltoJiantu(Encoding.UTF8.GetString(data, 1, (end < 0 ? data.Length : end) - 1));
        }

        public static object ExWrite(List_diagram lis)
        {
            return new[] { Version }.Concat(Encoding.UTF8.GetBytes(new JavaScriptSerializer().Serialize(lis.Lines))).ToArray();
        }

        public void ChangeBili(double b)
        {
            bili = b;
        }

        public int diaHeight
        {
            get { return Lines.Count == 0 ? 0 : (int)((Lines.Max(l => Math.Max(l.Y1, l.Y2)) - Lines.Min(l => Math.Min(l.Y1, l.Y2))) * bili) + 2 * Margin; }
        }

        /// <summary>A stroke's text as shown: a length converted to the unit and rounded to the step.</summary>
        public static string ShowText(string text)
        {
            double v;
            if (!double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out v)) return text ?? "";
            v /= danwei;
            if (quzheng > 0) v = Math.Round(v / quzheng) * quzheng;
            return Math.Round(v).ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>Draws the sketch with its top-left corner at (x, y), the lengths too when withText.</summary>
        public void DiagramPaint(Graphics g, int x, int y, bool withText)
        {
            if (Lines.Count == 0) return;
            float minX = Lines.Min(l => Math.Min(l.X1, l.X2)), minY = Lines.Min(l => Math.Min(l.Y1, l.Y2));
            Func<float, float, PointF> at = (px, py) => new PointF(x + Margin + (float)((px - minX) * bili), y + Margin + (float)((py - minY) * bili));
            using (Font f = new Font("宋体", 9))
                foreach (DiagramLine l in Lines)
                {
                    PointF a = at(l.X1, l.Y1), b = at(l.X2, l.Y2);
                    using (Pen p = new Pen(Color.Black, Math.Max(l.Pen, 1)))
                        g.DrawLine(p, a, b);
                    if (withText && !string.IsNullOrEmpty(l.Text))
                        g.DrawString(ShowText(l.Text), f, Brushes.Black, (a.X + b.X) / 2, (a.Y + b.Y) / 2 - f.Height);
                }
        }
    }
}
