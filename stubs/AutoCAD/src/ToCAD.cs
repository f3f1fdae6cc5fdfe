// Stand-in for the AutoCAD host (not the real product): the static ToCAD connection API that the
// schedule programs drive AutoCAD through, over the stand-in's one drawing. Its Entity, Layer,
// TextStyle and SelectionSet are also the objects the late-bound application object hands out.
// A cancelled prompt gives null (points, entities), -1 (integers) or "" (strings).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Host = AutoCAD.Host;
using Input = AutoCAD.Input;
using Db = Autodesk.AutoCAD.DatabaseServices;

namespace ToCAD
{
    public static class Apption
    {
        /// <summary>Reaches the running host; the stand-in is always there.</summary>
        public static bool Connect(bool visible, bool activate) => true;
        public static void MinWindow() => Host.Variables["WINDOWSTATE"] = "min";
        public static void MaxWindow() => Host.Variables["WINDOWSTATE"] = "max";
        /// <summary>A colour value for Entity.Color: 0x1000000 plus the RGB bits, above every palette index.</summary>
        public static int GetTrueColor(int r, int g, int b) => 0x1000000 | (r << 16) | (g << 8) | b;
    }

    public static class Document
    {
        private static Db.Database D => Host.Database;

        internal static Entity Add(Db.Entity e)
        {
            e.SetDatabaseDefaults();
            D.ModelSpaceRecord.AppendEntity(e);
            return new Entity(e);
        }
        public static Entity AddText(string text, double[] pt, double height) => Add(new DBText { TextString = text, Position = new Point3d(pt), AlignmentPoint = new Point3d(pt), Height = height });
        public static Entity AddText(string text, double x, double y, double height) => AddText(text, new[] { x, y }, height);
        public static Entity AddLine(double[] a, double[] b) => Add(new Line(new Point3d(a), new Point3d(b)));
        public static Entity AddLine(double x1, double y1, double x2, double y2) => AddLine(new[] { x1, y1 }, new[] { x2, y2 });
        /// <summary>A polyline through x, y pairs.</summary>
        public static Entity AddLightWeightPolyline(double[] xy)
        {
            var pl = new Polyline();
            for (int i = 0; i + 1 < xy.Length; i += 2) pl.AddVertexAt(pl.NumberOfVertices, new Point2d(xy[i], xy[i + 1]), 0, 0, 0);
            return Add(pl);
        }
        public static Entity AddPolyline(double[] xy) => AddLightWeightPolyline(xy);
        public static Entity AddCircle(double[] center, double radius) => Add(new Circle(new Point3d(center), Vector3d.ZAxis, radius));
        public static Entity AddArc(double[] center, double radius, double startAngle, double endAngle) => Add(new Arc(new Point3d(center), radius, startAngle, endAngle));
        public static TextStyle AddTextStyle(string name) => TextStyle.Add(name);
        /// <summary>Makes the style current for new texts; an unknown name fails.</summary>
        public static void ActiveTextStyle(string name) => D.Textstyle = D.TextStyles[name];
        /// <summary>Makes the layer current for new entities; an unknown name fails.</summary>
        public static void ActiveLayer(string name) => D.Clayer = ((LayerTableRecord)D.Layers[name].GetObject(OpenMode.ForRead)).Name;
    }

    public static class Layers
    {
        internal static IEnumerable<LayerTableRecord> All => Host.Database.Layers.Records<LayerTableRecord>();
        /// <summary>The layer of that name, made when it is missing.</summary>
        public static Layer Add(string name)
        {
            var t = Host.Database.Layers;
            if (!t.Has(name)) t.Add(new LayerTableRecord { Name = name });
            return new Layer((LayerTableRecord)t[name].GetObject(OpenMode.ForRead));
        }
        public static int Count => All.Count();
        public static Layer get_Item(int i) => new Layer(All.ElementAt(i));
        public static Layer get_Item(string name) => new Layer((LayerTableRecord)Host.Database.Layers[name].GetObject(OpenMode.ForRead));
    }

    public class Layer
    {
        internal Layer(LayerTableRecord r) { rec = r; }
        private readonly LayerTableRecord rec;
        public string Name { get => rec.Name; set => rec.Name = value; }
        public int Color { get => rec.Color.ColorIndex; set => rec.Color = Entity.ToColor(value); }
        public bool LayerOn { get => !rec.IsOff; set => rec.IsOff = !value; }
        public override string ToString() => Name;
    }

    public struct FontType
    {
        public FontType(string typeface) { Typeface = typeface; Bold = false; Italic = false; }
        public string Typeface;
        public bool Bold;
        public bool Italic;
    }

    public class TextStyle
    {
        internal TextStyle(TextStyleTableRecord r) { rec = r; }
        private readonly TextStyleTableRecord rec;
        internal static TextStyle Add(string name)
        {
            var t = Host.Database.TextStyles;
            if (!t.Has(name)) t.Add(new TextStyleTableRecord { Name = name });
            return new TextStyle((TextStyleTableRecord)t[name].GetObject(OpenMode.ForRead));
        }
        public string Name { get => rec.Name; set => rec.Name = value; }
        public string FontFile { get => rec.FileName; set => rec.FileName = value; }
        public string BigFontFile { get => rec.BigFontFileName; set => rec.BigFontFileName = value; }
        public double Width { get => rec.XScale; set => rec.XScale = value; }
        public double Height { get => rec.TextSize; set => rec.TextSize = value; }
        /// <summary>A typeface replaces the font file; a name ending in .shx is taken as the font file.</summary>
        public FontType Font
        {
            get => new FontType(rec.Typeface) { Bold = rec.Bold, Italic = rec.Italic };
            set
            {
                if ((value.Typeface ?? "").EndsWith(".shx", StringComparison.OrdinalIgnoreCase)) { rec.FileName = value.Typeface; rec.Typeface = ""; }
                else { rec.Typeface = value.Typeface ?? ""; rec.FileName = ""; }
                rec.Bold = value.Bold; rec.Italic = value.Italic;
            }
        }
        public void GetFont(out string typeface, out bool bold, out bool italic, out int charset, out int pitchAndFamily)
        {
            typeface = rec.Typeface; bold = rec.Bold; italic = rec.Italic; charset = 0; pitchAndFamily = 0;
        }
        public void SetFont(string typeface, bool bold, bool italic, int charset, int pitchAndFamily) =>
            Font = new FontType(typeface) { Bold = bold, Italic = italic };
    }

    public static class Utility
    {
        public static double[] GetPoint(string prompt) => Input.Point(Input.Next(prompt), out var p) ? p.ToArray() : null;
        public static double[] GetPoint(object basePoint, string prompt) => GetPoint(prompt);
        /// <summary>The angle of the line from a to b, 0 to 2π.</summary>
        public static double AngleFromXAxis(double[] a, double[] b) => new Vector2d(b[0] - a[0], b[1] - a[1]).Angle;
        public static int GetInteger(string prompt)
        {
            object x = Input.Next(prompt);
            return Input.Number(x, out double d) ? (int)d : -1;
        }
        /// <summary>The reply; without spaces allowed, up to its first space.</summary>
        public static string GetString(bool hasSpaces, string prompt)
        {
            string s = Convert.ToString(Input.Next(prompt) ?? "", CultureInfo.InvariantCulture);
            return !hasSpaces && s.Contains(" ") ? s.Substring(0, s.IndexOf(' ')) : s;
        }
        public static Entity GetEntity(string prompt)
        {
            var e = Input.Pick(Host.Database, Input.Next(prompt), out _);
            return e == null ? null : new Entity(e);
        }
    }

    public class SelectionSet
    {
        private List<Db.Entity> items = new List<Db.Entity>();
        public SelectionSet() { }
        public SelectionSet(string name) { Name = name; }
        public string Name { get; } = "";
        public int Count => items.Count;
        public Entity this[int i] => new Entity(items[i]);
        public void SelectOnScreen() => items = Input.Select(Host.Database, "") ?? new List<Db.Entity>();
        /// <summary>Selects, keeping what matches the DXF groups (type 0, layer 8, ... and -4 operators).</summary>
        public void SelectOnScreen(short[] filterType, object[] filterData)
        {
            var f = new Autodesk.AutoCAD.EditorInput.SelectionFilter(filterType.Select((t, i) => new TypedValue(t, filterData[i])).ToArray());
            items = (Input.Select(Host.Database, "") ?? new List<Db.Entity>()).Where(f.Matches).ToList();
        }
        public void Clear() => items.Clear();
        public void Delete() { items.Clear(); AutoCAD.AcadSelectionSets.Remove(this); }
    }

    /// <summary>One entity of the drawing, with the members of every kind; a member the kind lacks fails.</summary>
    public class Entity
    {
        public enum acAlignment
        {
            acAlignmentLeft = 0, acAlignmentCenter = 1, acAlignmentRight = 2, acAlignmentAligned = 3, acAlignmentMiddle = 4, acAlignmentFit = 5,
            acAlignmentTopLeft = 6, acAlignmentTopCenter = 7, acAlignmentTopRight = 8, acAlignmentMiddleLeft = 9, acAlignmentMiddleCenter = 10,
            acAlignmentMiddleRight = 11, acAlignmentBottomLeft = 12, acAlignmentBottomCenter = 13, acAlignmentBottomRight = 14
        }

        internal Entity(Db.Entity e) { Ent = e; }
        /// <summary>The same entity as another handle to it.</summary>
        public Entity(object entity) { Ent = entity is Entity t ? t.Ent : AutoCAD.Input.Unwrap(entity) ?? throw new ArgumentException("not an entity"); }
        internal Db.Entity Ent { get; }

        private T As<T>() where T : class => Ent as T ?? throw new InvalidOperationException($"{ObjectName} has no such property");

        internal static Autodesk.AutoCAD.Colors.Color ToColor(int c) => c >= 0x1000000
            ? Autodesk.AutoCAD.Colors.Color.FromRgb((byte)(c >> 16), (byte)(c >> 8), (byte)c) : Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, (short)c);

        public string ObjectName => Host.ClassName(Ent.GetType());
        public string Handle => Ent.Handle.ToString();
        public string Layer { get => Ent.Layer; set => Ent.Layer = value; }
        /// <summary>A palette index (256 by layer), or a true colour as GetTrueColor gives it.</summary>
        public int Color
        {
            get => Ent.Color.IsByColor ? Apption.GetTrueColor(Ent.Color.Red, Ent.Color.Green, Ent.Color.Blue) : Ent.Color.ColorIndex;
            set => Ent.Color = ToColor(value);
        }
        public bool Visible { get => Ent.Visible; set => Ent.Visible = value; }

        public double[] StartPoint { get => As<Curve>().StartPoint.ToArray(); set => As<Curve>().StartPoint = new Point3d(value); }
        public double[] EndPoint { get => As<Curve>().EndPoint.ToArray(); set => As<Curve>().EndPoint = new Point3d(value); }
        public double[] Center => (Ent is Arc a ? a.Center : As<Circle>().Center).ToArray();
        public double Radius => Ent is Arc a ? a.Radius : As<Circle>().Radius;
        public double ArcLength => As<Arc>().Length;
        public double Length => As<Curve>().Length;
        public double Area => As<Curve>().Area;
        public double Angle => As<Line>().Angle;
        public double StartAngle => As<Arc>().StartAngle;
        public double EndAngle => As<Arc>().EndAngle;
        public bool Closed { get => As<Curve>().Closed; set => As<Curve>().Closed = value; }

        /// <summary>The vertices as x, y pairs.</summary>
        public double[] Coordinates
        {
            get { var p = As<Polyline>(); return Enumerable.Range(0, p.NumberOfVertices).SelectMany(i => new[] { p.GetPoint2dAt(i).X, p.GetPoint2dAt(i).Y }).ToArray(); }
        }
        public double[] get_Coordinate(int i) { var p = As<Polyline>().GetPoint2dAt(i); return new[] { p.X, p.Y }; }
        public double ConstantWidth { get => As<Polyline>().ConstantWidth; set => As<Polyline>().ConstantWidth = value; }
        public void set_Width(int segment, double[] startEnd) { As<Polyline>().SetStartWidthAt(segment, startEnd[0]); As<Polyline>().SetEndWidthAt(segment, startEnd[1]); }
        public void SetBulge(int i, double bulge) => As<Polyline>().SetBulgeAt(i, bulge);
        public double GetBulge(int i) => As<Polyline>().GetBulgeAt(i);
        public double Thickness
        {
            get => Ent is Polyline p ? p.Thickness : Ent is Line l ? l.Thickness : As<DBText>().Thickness;
            set { if (Ent is Polyline p) p.Thickness = value; else if (Ent is Line l) l.Thickness = value; else As<DBText>().Thickness = value; }
        }

        public string TextString
        {
            get => Ent is MText m ? m.Contents : As<DBText>().TextString;
            set { if (Ent is MText m) m.Contents = value; else As<DBText>().TextString = value; }
        }
        public double[] InsertionPoint
        {
            get => (Ent is MText m ? m.Location : Ent is BlockReference b ? b.Position : As<DBText>().Position).ToArray();
            set { if (Ent is MText m) m.Location = new Point3d(value); else if (Ent is BlockReference b) b.Position = new Point3d(value); else As<DBText>().Position = new Point3d(value); }
        }
        public double Height
        {
            get => Ent is MText m ? m.TextHeight : As<DBText>().Height;
            set { if (Ent is MText m) m.TextHeight = value; else As<DBText>().Height = value; }
        }
        public double Rotation
        {
            get => Ent is MText m ? m.Rotation : Ent is BlockReference b ? b.Rotation : As<DBText>().Rotation;
            set { if (Ent is MText m) m.Rotation = value; else if (Ent is BlockReference b) b.Rotation = value; else As<DBText>().Rotation = value; }
        }
        public string StyleName
        {
            get => Ent is MText m ? m.TextStyleName : Ent is Dimension d ? d.DimensionStyleName : As<DBText>().TextStyleName;
            set { if (Ent is Dimension d) d.DimensionStyleName = value; else As<DBText>().TextStyleName = value; }
        }
        public double ScaleFactor { get => As<DBText>().WidthFactor; set => As<DBText>().WidthFactor = value; }
        public int HorizontalAlignment { get => (int)As<DBText>().HorizontalMode; set => As<DBText>().HorizontalMode = (TextHorizontalMode)value; }
        public int VerticalAlignment { get => (int)As<DBText>().VerticalMode; set => As<DBText>().VerticalMode = (TextVerticalMode)value; }
        public double[] TextAlignmentPoint { get => As<DBText>().AlignmentPoint.ToArray(); set => As<DBText>().AlignmentPoint = new Point3d(value); }
        /// <summary>The horizontal and vertical modes as one value; the base line counts as bottom for Left/Center/Right.</summary>
        public acAlignment Alignment
        {
            get
            {
                var t = As<DBText>();
                int h = (int)t.HorizontalMode, v = (int)t.VerticalMode;
                return v == 0 ? (acAlignment)h : (acAlignment)(6 + (3 - v) * 3 + Math.Min(h, 2));
            }
            set
            {
                var t = As<DBText>();
                var at = t.IsDefaultAlignment ? t.Position : t.AlignmentPoint;
                int a = (int)value;
                if (a < 6) { t.HorizontalMode = (TextHorizontalMode)a; t.VerticalMode = TextVerticalMode.TextBase; }
                else { t.HorizontalMode = (TextHorizontalMode)((a - 6) % 3); t.VerticalMode = (TextVerticalMode)(3 - (a - 6) / 3); }
                t.AlignmentPoint = at;
                if (t.IsDefaultAlignment) t.Position = at;
            }
        }
        public string TagString { get => Ent is AttributeReference r ? r.Tag : As<AttributeDefinition>().Tag; set { if (Ent is AttributeReference r) r.Tag = value; else As<AttributeDefinition>().Tag = value; } }
        public string Name => As<BlockReference>().Name;

        public double[] TextPosition { get => As<Dimension>().TextPosition.ToArray(); set => As<Dimension>().TextPosition = new Point3d(value); }
        public string TextOverride { get => As<Dimension>().DimensionText; set => As<Dimension>().DimensionText = value; }
        // A block reference answers with its scale, as the scale pickers read it.
        public double LinearScaleFactor { get => Ent is BlockReference b ? b.ScaleFactors.X : As<Dimension>().Dimlfac; set => As<Dimension>().Dimlfac = value; }
        public double Measurement() => As<Dimension>().Measurement;

        /// <summary>Lower left and upper right corners: x1, y1, x2, y2.</summary>
        public double[] GetBoundingBox()
        {
            var e = Ent.GeometricExtents;
            return new[] { e.MinPoint.X, e.MinPoint.Y, e.MaxPoint.X, e.MaxPoint.Y };
        }
        public void Rotate(double[] basePoint, double angle) => Ent.TransformBy(Matrix3d.Rotation(angle, Vector3d.ZAxis, new Point3d(basePoint)));
        public void Move(double[] from, double[] to) => Ent.TransformBy(Matrix3d.Displacement(new Point3d(to) - new Point3d(from)));
        public void Delete() => Ent.Erase();

        /// <summary>The values of the application's extended data, without their codes.</summary>
        public List<object> GetXData(string app) =>
            Ent.GetXDataForApplication(app)?.AsArray().Skip(1).Select(v => v.Value is Point3d p ? p.ToArray() : v.Value).ToList() ?? new List<object>();
        /// <summary>Sets the application's extended data from code, value pairs.</summary>
        public void SetXData(string app, object[] codesAndValues)
        {
            var rb = new ResultBuffer(new TypedValue(1001, app));
            for (int i = 0; i + 1 < codesAndValues.Length; i += 2) rb.Add(new TypedValue(Convert.ToInt32(codesAndValues[i]), codesAndValues[i + 1]));
            Ent.XData = rb;
        }
    }
}
