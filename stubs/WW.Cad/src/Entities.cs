// Stand-in for the DWG/DXF library's entities (see stubs/WW.Cad/src/IO.cs): line, lightweight
// polyline with bulges and widths, text, circle, arc and linear dimension. Angles are radians here
// and degrees in the file.
using System;
using System.Collections.Generic;
using System.Linq;
using WW.Cad.Model.Tables;
using WW.Math;

namespace WW.Cad.Model.Entities
{
    /// <summary>An entity colour: an AutoCAD colour index, or a 24-bit RGB value (true colour).</summary>
    public class EntityColor
    {
        public ColorType ColorType { get; private set; }
        public short ColorIndex { get; private set; }
        private int rgb;

        public static EntityColor CreateFromRgb(ColorType type, int rgb)
            => new EntityColor { ColorType = type, rgb = rgb & 0xFFFFFF, ColorIndex = NearestIndex(rgb & 0xFFFFFF) };

        public static EntityColor CreateFromColorIndex(short index)
            => new EntityColor { ColorType = ColorType.ByColorIndex, ColorIndex = index, rgb = IndexToRgb(index) };

        /// <summary>0xRRGGBB of this colour.</summary>
        public int Rgb => rgb;

        /// <summary>The standard index palette: 1–9 named colours, 10–249 24 hues in 5 shades at
        /// full and half saturation, 250–255 greys.</summary>
        internal static int IndexToRgb(int i)
        {
            int[] named = { 0, 0xFF0000, 0xFFFF00, 0x00FF00, 0x00FFFF, 0x0000FF, 0xFF00FF, 0xFFFFFF, 0x808080, 0xC0C0C0 };
            int[] greys = { 0x333333, 0x505050, 0x696969, 0x828282, 0xBEBEBE, 0xFFFFFF };
            if (i >= 1 && i <= 9) return named[i];
            if (i >= 250 && i <= 255) return greys[i - 250];
            if (i < 10 || i > 255) return 0xFFFFFF;
            double[] shade = { 1, 0.65, 0.5, 0.3, 0.15 };
            double h = (i - 10) / 10 * 15 / 60.0, v = shade[(i % 10) / 2], s = i % 2 == 1 ? 0.5 : 1;
            Func<double, int> c = n =>
            {
                double k = (n + h) % 6;
                return (int)System.Math.Round(255 * v * (1 - s * System.Math.Max(0, System.Math.Min(System.Math.Min(k, 4 - k), 1))));
            };
            return c(5) << 16 | c(3) << 8 | c(1);
        }

        private static readonly int[] palette = Enumerable.Range(0, 256).Select(IndexToRgb).ToArray();

        private static short NearestIndex(int rgb)
        {
            short best = 7;
            long bestD = long.MaxValue;
            for (short i = 1; i < 256; i++)
            {
                int p = palette[i];
                long dr = (p >> 16) - (rgb >> 16), dg = (p >> 8 & 255) - (rgb >> 8 & 255), db = (p & 255) - (rgb & 255);
                long d = dr * dr + dg * dg + db * db;
                if (d < bestD) { bestD = d; best = i; }
            }
            return best;
        }
    }

    public static class EntityColors
    {
        public static EntityColor White => EntityColor.CreateFromColorIndex(7);
    }

    public abstract class DxfEntity
    {
        public EntityColor Color = EntityColors.White;
        public DxfLayer Layer;
        internal abstract string EntityType { get; }
    }

    public class DxfLine : DxfEntity
    {
        public Point3D Start, End;
        internal override string EntityType => "LINE";
        public DxfLine(Point2D start, Point2D end) : this(new Point3D(start.X, start.Y, 0), new Point3D(end.X, end.Y, 0)) { }
        public DxfLine(Point3D start, Point3D end) { Start = start; End = end; }
    }

    public class DxfLwPolyline : DxfEntity
    {
        public class Vertex
        {
            public Point2D Position;
            public double Bulge, StartWidth, EndWidth;
            public Vertex(double x, double y) { Position = new Point2D(x, y); }
            public Vertex(Point2D position, double bulge) { Position = position; Bulge = bulge; }
            public Vertex(Point2D position, double startWidth, double endWidth)
            {
                Position = position; StartWidth = startWidth; EndWidth = endWidth;
            }
        }

        public List<Vertex> Vertices { get; } = new List<Vertex>();
        public bool Closed;
        public double ConstantWidth;
        internal override string EntityType => "LWPOLYLINE";
    }

    public class DxfText : DxfEntity
    {
        public string Text;
        public Point3D Position;
        /// <summary>The second point of the text (group 11), when one is set.</summary>
        public Point3D? AlignmentPoint1;
        public double Height, Thickness, Rotation, WidthFactor = 1;
        public DxfTextStyle Style;
        internal override string EntityType => "TEXT";
        public DxfText(string text, Point3D position, double height) { Text = text; Position = position; Height = height; }
    }

    public class DxfCircle : DxfEntity
    {
        public Point3D Center;
        public double Radius;
        internal override string EntityType => "CIRCLE";
        public DxfCircle(Point3D center, double radius) { Center = center; Radius = radius; }
    }

    public class DxfArc : DxfEntity
    {
        public Point3D Center;
        public double Radius, StartAngle, EndAngle;
        internal override string EntityType => "ARC";
        public DxfArc(Point3D center, double radius, double startAngle, double endAngle)
        {
            Center = center; Radius = radius; StartAngle = startAngle; EndAngle = endAngle;
        }
    }

    public abstract class DxfDimension : DxfEntity
    {
        public DxfDimensionStyle DimensionStyle;
        public string Text = "";
        internal override string EntityType => "DIMENSION";

        /// <summary>A rotated linear dimension between two extension line origins.</summary>
        public class Linear : DxfDimension
        {
            public Point3D ExtensionLine1StartPoint, ExtensionLine2StartPoint, DimensionLineLocation;
            public double Rotation;
            public Linear(DxfDimensionStyle style) { DimensionStyle = style; }
        }
    }
}
