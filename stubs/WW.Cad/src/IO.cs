// Stand-in for the commercial DWG/DXF library Snow uses (WW.Cad), written from Snow's calls only.
// It reads and writes DXF text (ASCII; UTF-8 from the 2007 format on, \U+XXXX escapes before it):
// header version, layer, text style and dimension style tables, and the entities Snow draws with.
// The binary DWG format is out of its reach: CadReader refuses a DWG (or binary DXF) file with a
// clear message, and DwgWriter writes DXF text whatever the file is called.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WW.Cad.Model.Tables;
using WW.Math;

namespace WW.Cad.IO
{
    /// <summary>A file this library cannot read.</summary>
    public class DxfException : Exception
    {
        public DxfException(string message) : base(message) { }
    }

    public static class CadReader
    {
        public static DxfModel Read(string path)
        {
            byte[] bytes = File.ReadAllBytes(path);
            string head = Encoding.ASCII.GetString(bytes, 0, System.Math.Min(bytes.Length, 22));
            if (head.StartsWith("AC10") || head.StartsWith("AC1."))
                throw new DxfException("\"" + path + "\" is a binary DWG drawing (" + head.Substring(0, 6) +
                    "). Only DXF text files can be read here: save the drawing as DXF first.");
            if (head.StartsWith("AutoCAD Binary DXF"))
                throw new DxfException("\"" + path + "\" is a binary DXF file. Only DXF text files can be read here.");
            return new DxfTextReader(bytes).Read();
        }
    }

    public static class DwgWriter
    {
        /// <summary>Writes the model as DXF text in the header's version.</summary>
        public static void Write(string path, DxfModel model)
        {
            File.WriteAllText(path, new DxfTextWriter(model).Write(), new UTF8Encoding(false));
        }
    }

    class DxfTextReader
    {
        private readonly List<KeyValuePair<int, string>> pairs = new List<KeyValuePair<int, string>>();

        public DxfTextReader(byte[] bytes)
        {
            string text = new UTF8Encoding(false, false).GetString(bytes);
            var lines = text.Split('\n');
            for (int i = 0; i + 1 < lines.Length; i += 2)
            {
                if (!int.TryParse(lines[i].Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out int code))
                    throw new DxfException("Not a DXF text file: line " + (i + 1) + " is not a group code.");
                pairs.Add(new KeyValuePair<int, string>(code, Unescape(lines[i + 1].TrimEnd('\r'))));
            }
            if (pairs.Count == 0 || pairs[0].Key != 0 || pairs[0].Value.Trim() != "SECTION")
                throw new DxfException("Not a DXF text file: it does not begin with a SECTION.");
        }

        private static string Unescape(string s)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < s.Length; i++)
            {
                if (s[i] == '\\' && i + 6 < s.Length && s[i + 1] == 'U' && s[i + 2] == '+' &&
                    int.TryParse(s.Substring(i + 3, 4), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out int c))
                {
                    sb.Append((char)c);
                    i += 6;
                }
                else sb.Append(s[i]);
            }
            return sb.ToString();
        }

        public DxfModel Read()
        {
            var model = new DxfModel();
            var styles = new Dictionary<string, DxfTextStyle>();
            string section = null;
            int i = 0;
            while (i < pairs.Count)
            {
                // One record: a group 0 and the groups up to the next group 0.
                int end = i + 1;
                while (end < pairs.Count && pairs[end].Key != 0) end++;
                var rec = pairs.GetRange(i, end - i);
                string type = rec[0].Value.Trim();
                i = end;
                if (type == "SECTION") { section = Get(rec, 2, ""); ReadHeader(model, rec); continue; }
                if (type == "ENDSEC") { section = null; continue; }
                // Records in any section other than TABLES and ENTITIES, such as BLOCKS or
                // OBJECTS, are passed over in this stub, so block definitions and objects never
                // reach the model, unlike the full library, which loads them.
                if (section == "TABLES") ReadTableRecord(model, type, rec, styles);
                else if (section == "ENTITIES") ReadEntity(model, type, rec);
            }
            return model;
        }

        private static void ReadHeader(DxfModel model, List<KeyValuePair<int, string>> rec)
        {
            for (int k = 0; k + 1 < rec.Count; k++)
                if (rec[k].Key == 9 && rec[k].Value.Trim() == "$ACADVER")
                {
                    int v = Array.IndexOf(DxfModel.VersionCodes, rec[k + 1].Value.Trim());
                    model.Header.AcadVersion = v < 0 ? DxfVersion.Dxf12 : (DxfVersion)v;
                }
        }

        private static void ReadTableRecord(DxfModel model, string type, List<KeyValuePair<int, string>> rec,
            Dictionary<string, DxfTextStyle> styles)
        {
            switch (type)
            {
                case "LAYER":
                    model.Layers.Add(new DxfLayer(Get(rec, 2, "0")) { Color = ReadColor(rec) });
                    break;
                case "STYLE":
                    var s = new DxfTextStyle(Get(rec, 2, ""), Get(rec, 3, "")) { BigFontFilename = Get(rec, 4, "") };
                    model.TextStyles.Add(s);
                    styles[Get(rec, 5, s.Name)] = s;
                    break;
                case "DIMSTYLE":
                    var d = new DxfDimensionStyle(model)
                    {
                        Name = Get(rec, 2, "STANDARD"),
                        ArrowSize = Num(rec, 41, 2.5),
                        ExtensionLineOffset = Num(rec, 42, 0.625),
                        ExtensionLineExtension = Num(rec, 44, 1.25),
                        DimensionLineExtension = Num(rec, 46, 0),
                        TextHeight = Num(rec, 140, 2.5),
                        LinearScaleFactor = Num(rec, 144, 1),
                        DimensionLineGap = Num(rec, 147, 0.625),
                    };
                    styles.TryGetValue(Get(rec, 340, ""), out d.TextStyle);
                    model.DimensionStyles.Add(d);
                    break;
            }
        }

        private static void ReadEntity(DxfModel model, string type, List<KeyValuePair<int, string>> rec)
        {
            DxfEntity e;
            const double deg = System.Math.PI / 180;
            switch (type)
            {
                case "LINE":
                    e = new DxfLine(Pt(rec, 10), Pt(rec, 11));
                    break;
                case "LWPOLYLINE":
                    var pl = new DxfLwPolyline { Closed = ((int)Num(rec, 70, 0) & 1) == 1, ConstantWidth = Num(rec, 43, 0) };
                    foreach (var p in rec)
                    {
                        var last = pl.Vertices.Count > 0 ? pl.Vertices[pl.Vertices.Count - 1] : null;
                        double v = p.Key >= 10 && p.Key <= 42 ? Parse(p.Value) : 0;
                        if (p.Key == 10) pl.Vertices.Add(new DxfLwPolyline.Vertex(v, 0));
                        else if (last == null) continue;
                        else if (p.Key == 20) last.Position.Y = v;
                        else if (p.Key == 40) last.StartWidth = v;
                        else if (p.Key == 41) last.EndWidth = v;
                        else if (p.Key == 42) last.Bulge = v;
                    }
                    e = pl;
                    break;
                case "TEXT":
                    var t = new DxfText(Get(rec, 1, ""), Pt(rec, 10), Num(rec, 40, 0))
                    {
                        Rotation = Num(rec, 50, 0) * deg,
                        WidthFactor = Num(rec, 41, 1),
                        Thickness = Num(rec, 39, 0),
                        Style = model.TextStyles[Get(rec, 7, "STANDARD")],
                    };
                    if (rec.Exists(p => p.Key == 11)) t.AlignmentPoint1 = Pt(rec, 11);
                    e = t;
                    break;
                case "CIRCLE":
                    e = new DxfCircle(Pt(rec, 10), Num(rec, 40, 0));
                    break;
                case "ARC":
                    e = new DxfArc(Pt(rec, 10), Num(rec, 40, 0), Num(rec, 50, 0) * deg, Num(rec, 51, 0) * deg);
                    break;
                case "DIMENSION":
                    int kind = (int)Num(rec, 70, 0) & 7;
                    // Only rotated (0) and aligned (1) linear dimensions are kept here: angular,
                    // diameter, radius and ordinate dimensions are dropped without a trace. An
                    // aligned one also becomes a rotated Linear dimension, whereas the full
                    // library models each of these dimension kinds as its own type.
                    if (kind > 1) return;
                    var dm = new DxfDimension.Linear(model.DimensionStyles[Get(rec, 3, "STANDARD")])
                    {
                        ExtensionLine1StartPoint = Pt(rec, 13),
                        ExtensionLine2StartPoint = Pt(rec, 14),
                        DimensionLineLocation = Pt(rec, 10),
                        Rotation = Num(rec, 50, 0) * deg,
                        Text = Get(rec, 1, ""),
                    };
                    // An aligned dimension runs along its extension line origins.
                    if (kind == 1)
                        dm.Rotation = System.Math.Atan2(dm.ExtensionLine2StartPoint.Y - dm.ExtensionLine1StartPoint.Y,
                            dm.ExtensionLine2StartPoint.X - dm.ExtensionLine1StartPoint.X);
                    e = dm;
                    break;
                default:
                    // Every other entity type, MTEXT and INSERT among them, is silently dropped in
                    // this stub, while the full library reads them into the model.
                    return;
            }
            string layer = Get(rec, 8, "0");
            if (!model.Layers.Contains(layer)) model.Layers.Add(new DxfLayer(layer));
            e.Layer = model.Layers[layer];
            e.Color = rec.Exists(p => p.Key == 62 || p.Key == 420) ? ReadColor(rec) : EntityColor.CreateFromColorIndex(256);
            model.Entities.Add(e);
        }

        /// <summary>True colour (420) wins over the index (62); 256 is "by layer".</summary>
        private static EntityColor ReadColor(List<KeyValuePair<int, string>> rec)
        {
            if (rec.Exists(p => p.Key == 420))
                return EntityColor.CreateFromRgb(ColorType.ByColor, (int)Num(rec, 420, 0));
            return EntityColor.CreateFromColorIndex((short)System.Math.Abs(Num(rec, 62, 7)));
        }

        private static string Get(List<KeyValuePair<int, string>> rec, int code, string def)
        {
            int k = rec.FindIndex(1, p => p.Key == code);
            return k < 0 ? def : code == 1 ? rec[k].Value : rec[k].Value.Trim();
        }

        private static double Num(List<KeyValuePair<int, string>> rec, int code, double def)
        {
            int k = rec.FindIndex(1, p => p.Key == code);
            return k < 0 ? def : Parse(rec[k].Value);
        }

        private static double Parse(string s)
        {
            if (!double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out double v))
                throw new DxfException("Not a DXF text file: \"" + s.Trim() + "\" is not a number.");
            return v;
        }

        private static Point3D Pt(List<KeyValuePair<int, string>> rec, int code)
            => new Point3D(Num(rec, code, 0), Num(rec, code + 10, 0), Num(rec, code + 20, 0));
    }

    class DxfTextWriter
    {
        private readonly DxfModel model;
        private readonly StringBuilder sb = new StringBuilder();
        private readonly Dictionary<DxfTextStyle, string> handles = new Dictionary<DxfTextStyle, string>();
        private int handle = 0x20;

        public DxfTextWriter(DxfModel model) { this.model = model; }

        public string Write()
        {
            const double deg = 180 / System.Math.PI;
            G(0, "SECTION"); G(2, "HEADER");
            G(9, "$ACADVER"); G(1, DxfModel.VersionCodes[(int)model.Header.AcadVersion]);
            G(0, "ENDSEC");
            G(0, "SECTION"); G(2, "TABLES");
            var layers = new List<DxfLayer>(model.Layers);
            if (!model.Layers.Contains("0")) layers.Insert(0, new DxfLayer("0"));
            foreach (var e in model.Entities)
                if (e.Layer != null && !layers.Contains(e.Layer)) layers.Add(e.Layer);
            Table("LAYER", layers.Count);
            foreach (var l in layers)
            {
                G(0, "LAYER"); G(5, Handle()); G(2, l.Name); G(70, "0"); Color(l.Color); G(6, "CONTINUOUS");
            }
            G(0, "ENDTAB");
            Table("STYLE", model.TextStyles.Count);
            foreach (var s in model.TextStyles)
            {
                handles[s] = Handle();
                G(0, "STYLE"); G(5, handles[s]); G(2, s.Name); G(70, "0"); N(40, 0); N(41, 1);
                G(3, s.FontFilename); G(4, s.BigFontFilename ?? "");
            }
            G(0, "ENDTAB");
            Table("DIMSTYLE", model.DimensionStyles.Count);
            foreach (var d in model.DimensionStyles)
            {
                G(0, "DIMSTYLE"); G(105, Handle()); G(2, d.Name); G(70, "0");
                N(41, d.ArrowSize); N(42, d.ExtensionLineOffset); N(44, d.ExtensionLineExtension);
                N(46, d.DimensionLineExtension); N(140, d.TextHeight); N(144, d.LinearScaleFactor);
                N(147, d.DimensionLineGap);
                if (d.TextStyle != null && handles.ContainsKey(d.TextStyle)) G(340, handles[d.TextStyle]);
            }
            G(0, "ENDTAB");
            G(0, "ENDSEC");
            G(0, "SECTION"); G(2, "ENTITIES");
            foreach (var e in model.Entities)
            {
                G(0, e.EntityType); G(5, Handle()); G(8, e.Layer?.Name ?? "0"); Color(e.Color);
                switch (e)
                {
                    case DxfLine l:
                        P(10, l.Start); P(11, l.End);
                        break;
                    case DxfLwPolyline pl:
                        G(90, pl.Vertices.Count.ToString(CultureInfo.InvariantCulture)); G(70, pl.Closed ? "1" : "0");
                        N(43, pl.ConstantWidth);
                        foreach (var v in pl.Vertices)
                        {
                            N(10, v.Position.X); N(20, v.Position.Y);
                            if (v.StartWidth != 0 || v.EndWidth != 0) { N(40, v.StartWidth); N(41, v.EndWidth); }
                            if (v.Bulge != 0) N(42, v.Bulge);
                        }
                        break;
                    case DxfText t:
                        N(39, t.Thickness); P(10, t.Position); N(40, t.Height); G(1, t.Text);
                        N(50, t.Rotation * deg); N(41, t.WidthFactor); G(7, t.Style?.Name ?? "STANDARD");
                        if (t.AlignmentPoint1 != null) P(11, t.AlignmentPoint1.Value);
                        break;
                    case DxfCircle c:
                        P(10, c.Center); N(40, c.Radius);
                        break;
                    case DxfArc a:
                        P(10, a.Center); N(40, a.Radius); N(50, a.StartAngle * deg); N(51, a.EndAngle * deg);
                        break;
                    case DxfDimension.Linear dm:
                        G(3, dm.DimensionStyle?.Name ?? "STANDARD"); P(10, dm.DimensionLineLocation); G(1, dm.Text ?? "");
                        G(70, "0"); P(13, dm.ExtensionLine1StartPoint); P(14, dm.ExtensionLine2StartPoint);
                        N(50, dm.Rotation * deg);
                        break;
                }
            }
            G(0, "ENDSEC");
            G(0, "EOF");
            return sb.ToString();
        }

        private string Handle() => (handle++).ToString("X");

        private void Table(string name, int count)
        {
            G(0, "TABLE"); G(2, name); G(70, count.ToString(CultureInfo.InvariantCulture));
        }

        private void Color(EntityColor c)
        {
            if (c == null || c.ColorType == ColorType.ByLayer) { G(62, "256"); return; }
            G(62, c.ColorIndex.ToString(CultureInfo.InvariantCulture));
            if (c.ColorType == ColorType.ByColor) G(420, c.Rgb.ToString(CultureInfo.InvariantCulture));
        }

        private void P(int code, Point3D p) { N(code, p.X); N(code + 10, p.Y); N(code + 20, p.Z); }

        private void N(int code, double v) => G(code, v.ToString("R", CultureInfo.InvariantCulture));

        /// <summary>One group; before the 2007 format, characters beyond ASCII are written as \U+XXXX.</summary>
        private void G(int code, string value)
        {
            sb.Append(code.ToString(CultureInfo.InvariantCulture).PadLeft(3)).Append("\r\n");
            bool escape = model.Header.AcadVersion < DxfVersion.Dxf21;
            foreach (char ch in value)
                if (escape && ch > 127) sb.Append("\\U+").Append(((int)ch).ToString("X4"));
                else sb.Append(ch);
            sb.Append("\r\n");
        }
    }
}
