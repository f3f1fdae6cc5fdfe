// Stand-in for the AutoCAD host (not the real product): Autodesk.AutoCAD.DatabaseServices as the
// plug-in calls it, over one in-memory drawing. Transactions hand out the objects themselves (no
// undo); entities compute their own geometry, extents and explode.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1, ForNotify = 2 }

    /// <summary>DXF group codes.</summary>
    public enum DxfCode
    {
        Operator = -4, Start = 0, Text = 1, BlockName = 2, TextStyleName = 7, LayerName = 8, XCoordinate = 10,
        Real = 40, LinetypeName = 6, Visibility = 60, Color = 62, ExtendedDataAsciiString = 1000,
        ExtendedDataRegAppName = 1001, ExtendedDataControlString = 1002, ExtendedDataLayerName = 1003,
        ExtendedDataBinaryChunk = 1004, ExtendedDataHandle = 1005, ExtendedDataXCoordinate = 1010,
        ExtendedDataWorldXCoordinate = 1011, ExtendedDataWorldXDisp = 1012, ExtendedDataWorldXDir = 1013,
        ExtendedDataReal = 1040, ExtendedDataDist = 1041, ExtendedDataScale = 1042,
        ExtendedDataInteger16 = 1070, ExtendedDataInteger32 = 1071
    }

    public struct TypedValue
    {
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public TypedValue(int typeCode) : this(typeCode, null) { }
        public short TypeCode { get; }
        public object Value { get; }
        public override string ToString() => $"({TypeCode},{Value})";
    }

    /// <summary>A list of typed values; enumerable without a type so that VB indexes it by position.</summary>
    public class ResultBuffer : IEnumerable, IDisposable
    {
        private readonly List<TypedValue> values = new List<TypedValue>();
        public ResultBuffer() { }
        public ResultBuffer(params TypedValue[] values) { this.values.AddRange(values); }
        public void Add(TypedValue value) => values.Add(value);
        public TypedValue[] AsArray() => values.ToArray();
        public IEnumerator GetEnumerator() => values.GetEnumerator();
        public void Dispose() { }
        public override string ToString() => string.Join("", values);
    }

    public struct Handle
    {
        public Handle(long value) { Value = value; }
        public long Value { get; }
        public override string ToString() => Value.ToString("X");
    }

    public struct ObjectId
    {
        internal ObjectId(DBObject o) { Object = o; }
        internal DBObject Object { get; }
        public static ObjectId Null => default;
        public bool IsNull => Object == null;
        public bool IsErased => Object != null && Object.IsErased;
        public Handle Handle => Object?.Handle ?? default;
        public Database Database => Object?.Database;
        /// <summary>
        /// The mode is ignored here and no transaction is needed; in AutoCAD this opens the object
        /// through the top transaction and fails when there is none.
        /// </summary>
        public DBObject GetObject(OpenMode mode) => Object;
        public static bool operator ==(ObjectId a, ObjectId b) => a.Object == b.Object;
        public static bool operator !=(ObjectId a, ObjectId b) => a.Object != b.Object;
        public override bool Equals(object o) => o is ObjectId id && id == this;
        public override int GetHashCode() => Object?.GetHashCode() ?? 0;
        public override string ToString() => IsNull ? "(0)" : $"({Handle})";
    }

    public class ObjectIdCollection : List<ObjectId>
    {
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) : base(ids) { }
    }

    public class DBObjectCollection : List<DBObject>
    {
    }

    public class IdMapping : Dictionary<ObjectId, ObjectId>
    {
    }

    public struct Extents3d
    {
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
        public Point3d MinPoint { get; private set; }
        public Point3d MaxPoint { get; private set; }
        internal static Extents3d Of(IEnumerable<Point3d> pts)
        {
            var a = pts.ToList();
            return new Extents3d(new Point3d(a.Min(p => p.X), a.Min(p => p.Y), a.Min(p => p.Z)),
                new Point3d(a.Max(p => p.X), a.Max(p => p.Y), a.Max(p => p.Z)));
        }
        public void AddPoint(Point3d p) => this = Of(new[] { MinPoint, MaxPoint, p });
        public override string ToString() => $"{MinPoint}-{MaxPoint}";
    }

    public struct Extents2d
    {
        public Extents2d(double x1, double y1, double x2, double y2) { MinPoint = new Point2d(x1, y1); MaxPoint = new Point2d(x2, y2); }
        public Extents2d(Point2d min, Point2d max) { MinPoint = min; MaxPoint = max; }
        public Point2d MinPoint { get; }
        public Point2d MaxPoint { get; }
    }

    public class DBObject : Drawable
    {
        private List<KeyValuePair<string, List<TypedValue>>> xdata = new List<KeyValuePair<string, List<TypedValue>>>();
        public ObjectId ObjectId => Database == null ? ObjectId.Null : new ObjectId(this);
        public ObjectId Id => ObjectId;
        public ObjectId OwnerId { get; internal set; }
        public Database Database { get; internal set; }
        public Handle Handle { get; internal set; }
        public bool IsErased { get; private set; }
        public ObjectId ExtensionDictionary { get; private set; }

        /// <summary>All the object's extended data, each application's group led by its 1001 name.</summary>
        public ResultBuffer XData
        {
            get
            {
                if (xdata.Count == 0) return null;
                var rb = new ResultBuffer();
                foreach (var p in xdata) { rb.Add(new TypedValue(1001, p.Key)); foreach (var v in p.Value) rb.Add(v); }
                return rb;
            }
            set
            {
                // Each application named in the buffer gets the values that follow its name; one
                // named with no values loses its data.
                List<TypedValue> cur = null;
                foreach (TypedValue v in value?.AsArray() ?? new TypedValue[0])
                {
                    if (v.TypeCode == 1001)
                    {
                        string app = Convert.ToString(v.Value);
                        int i = xdata.FindIndex(p => string.Equals(p.Key, app, StringComparison.OrdinalIgnoreCase));
                        if (i >= 0) xdata.RemoveAt(i);
                        cur = new List<TypedValue>();
                        xdata.Add(new KeyValuePair<string, List<TypedValue>>(app, cur));
                    }
                    else cur?.Add(v);
                }
                xdata.RemoveAll(p => p.Value.Count == 0);
            }
        }

        public ResultBuffer GetXDataForApplication(string app)
        {
            // Wildcards as in selection filters: "*" gives the first application's data.
            foreach (var p in xdata)
                if (EditorInput.SelectionFilter.Wild(app, p.Key))
                {
                    var rb = new ResultBuffer(new TypedValue(1001, p.Key));
                    foreach (var v in p.Value) rb.Add(v);
                    return rb;
                }
            return null;
        }

        internal IEnumerable<string> XDataApps => xdata.Select(p => p.Key);

        public void Erase() => Erase(true);
        public void Erase(bool erasing) { IsErased = erasing; }
        /// <summary>
        /// The body is empty here because objects are never opened; in AutoCAD it turns an object
        /// opened for read into one open for write.
        /// </summary>
        public void UpgradeOpen() { }
        public void CreateExtensionDictionary()
        {
            if (ExtensionDictionary.IsNull && Database != null) ExtensionDictionary = Database.Register(new DBDictionary());
        }

        /// <summary>A copy outside any database, extended data included.</summary>
        public virtual object Clone()
        {
            var c = (DBObject)MemberwiseClone();
            c.Database = null; c.OwnerId = ObjectId.Null; c.Handle = default; c.ExtensionDictionary = ObjectId.Null; c.IsErased = false;
            c.xdata = new List<KeyValuePair<string, List<TypedValue>>>();
            c.XData = XData;
            c.CloneParts();
            return c;
        }
        internal virtual void CloneParts() { }

        internal string XDataText() => string.Join(" ", xdata.Select(p => p.Key + "[" + string.Join(",", p.Value.Select(v => Convert.ToString(v.Value is double[] d ? string.Join(";", d) : v.Value, CultureInfo.InvariantCulture))) + "]"));
    }

    public class Xrecord : DBObject
    {
        public ResultBuffer Data { get; set; }
    }

    public abstract class Entity : DBObject
    {
        public string Layer { get; set; } = "0";
        public ObjectId LayerId
        {
            get => Database == null ? ObjectId.Null : Database.Layers[Layer];
            set => Layer = ((LayerTableRecord)value.Object).Name;
        }
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        public int ColorIndex { get => Color.ColorIndex; set => Color = Color.FromColorIndex(ColorMethod.ByAci, (short)value); }
        public bool Visible { get; set; } = true;
        public string Linetype { get; set; } = "ByLayer";

        /// <summary>Takes the current layer of the working drawing.</summary>
        public void SetDatabaseDefaults()
        {
            var db = Database ?? HostApplicationServices.WorkingDatabase;
            Layer = db.Clayer;
            // Only the layer and colour are set here; AutoCAD also applies the drawing's current
            // linetype, linetype scale, lineweight and other entity defaults.
            Color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        }
        /// <summary>
        /// The db argument is ignored, so the entity's own drawing is used, or else the working
        /// drawing; in AutoCAD the defaults come from db.
        /// </summary>
        public void SetDatabaseDefaults(Database db) => SetDatabaseDefaults();

        public abstract Extents3d GeometricExtents { get; }
        public abstract void TransformBy(Matrix3d m);
        internal abstract string Describe();
        /// <summary>Distance from a point to what is drawn, for picks.</summary>
        internal virtual double DistanceTo(Point3d p)
        {
            var e = GeometricExtents;
            double dx = Math.Max(0, Math.Max(e.MinPoint.X - p.X, p.X - e.MaxPoint.X));
            double dy = Math.Max(0, Math.Max(e.MinPoint.Y - p.Y, p.Y - e.MaxPoint.Y));
            return Math.Sqrt(dx * dx + dy * dy);
        }
        internal virtual void DrawOwn(WorldDraw wd) { }
        internal virtual void ExplodeOwn(DBObjectCollection parts) => throw new Runtime.Exception(ErrorStatus.NotApplicable);

        /// <summary>Pieces of the entity, through a transform overrule when one applies.</summary>
        public void Explode(DBObjectCollection parts)
        {
            var rule = Overrule.For<TransformOverrule>(this).FirstOrDefault();
            if (rule != null) rule.Explode(this, parts); else ExplodeOwn(parts);
        }

        /// <summary>The grips offered for editing: a grip overrule's, else one grip at each defining point.</summary>
        public void GetGripPoints(GripDataCollection grips, double curViewUnitSize, int gripSize, Vector3d curViewDir, GetGripPointsFlags bitFlags)
        {
            var rule = Overrule.For<GripOverrule>(this).FirstOrDefault() ?? new GripOverrule();
            rule.GetGripPoints(this, grips, curViewUnitSize, gripSize, curViewDir, bitFlags);
        }
        /// <summary>Moves the given grips by offset: through a grip overrule, else the whole entity.</summary>
        public void MoveGripPointsAt(GripDataCollection grips, Vector3d offset, MoveGripPointsFlags bitFlags)
        {
            var rule = Overrule.For<GripOverrule>(this).FirstOrDefault() ?? new GripOverrule();
            rule.MoveGripPointsAt(this, grips, offset, bitFlags);
        }
        /// <summary>
        /// Every entity type shown here keeps this default, which gives a single grip at the
        /// minimum corner of its extents; AutoCAD gives each entity type its own grips, such as the
        /// two ends and the midpoint of a line.
        /// </summary>
        internal virtual IEnumerable<Point3d> GripPointsOwn() { yield return GeometricExtents.MinPoint; }

        internal static double SegDist(Point3d p, Point3d a, Point3d b)
        {
            var ab = b - a; double l2 = ab.DotProduct(ab);
            double t = l2 == 0 ? 0 : Math.Max(0, Math.Min(1, (p - a).DotProduct(ab) / l2));
            return p.DistanceTo(a + ab * t);
        }
        internal static string F(double d) => Math.Round(d, 4).ToString(CultureInfo.InvariantCulture);
        internal static string F(Point3d p) => $"({F(p.X)},{F(p.Y)})";
    }

    public abstract class Curve : Entity
    {
        public virtual Point3d StartPoint { get; set; }
        public virtual Point3d EndPoint { get; set; }
        public abstract double Length { get; }
        public virtual double Area => 0;
        public virtual bool Closed { get; set; }
    }

    public class Line : Curve
    {
        public Line() { }
        public Line(Point3d start, Point3d end) { StartPoint = start; EndPoint = end; }
        public Vector3d Delta => EndPoint - StartPoint;
        public double Angle => new Vector2d(Delta.X, Delta.Y).Angle;
        public override double Length => Delta.Length;
        /// <summary>
        /// The normal is fixed to the Z axis here; in AutoCAD each line carries its own normal,
        /// which can be set.
        /// </summary>
        public Vector3d Normal => Vector3d.ZAxis;
        public double Thickness { get; set; }
        public override Extents3d GeometricExtents => Extents3d.Of(new[] { StartPoint, EndPoint });
        public override void TransformBy(Matrix3d m) { StartPoint = StartPoint.TransformBy(m); EndPoint = EndPoint.TransformBy(m); }
        internal override double DistanceTo(Point3d p) => SegDist(p, StartPoint, EndPoint);
        internal override void DrawOwn(WorldDraw wd) => wd.Geometry.WorldLine(StartPoint, EndPoint);
        internal override string Describe() => $"LINE {F(StartPoint)}-{F(EndPoint)}";
    }

    public class Circle : Curve
    {
        public Circle() { }
        /// <summary>
        /// The normal argument is ignored here, so every circle lies flat in XY; in AutoCAD the
        /// normal sets the plane of the circle.
        /// </summary>
        public Circle(Point3d center, Vector3d normal, double radius) { Center = center; Radius = radius; }
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public double Circumference => 2 * Math.PI * Radius;
        public override double Length => Circumference;
        public override double Area => Math.PI * Radius * Radius;
        public override bool Closed { get => true; set { } }
        public override Point3d StartPoint { get => Center + new Vector3d(Radius, 0, 0); set { } }
        public override Point3d EndPoint { get => StartPoint; set { } }
        public override Extents3d GeometricExtents => new Extents3d(Center - new Vector3d(Radius, Radius, 0), Center + new Vector3d(Radius, Radius, 0));
        public override void TransformBy(Matrix3d m)
        {
            var c = Center.TransformBy(m);
            Radius = (Center + new Vector3d(Radius, 0, 0)).TransformBy(m).DistanceTo(c);
            Center = c;
        }
        internal override double DistanceTo(Point3d p) => Math.Abs(p.DistanceTo(Center) - Radius);
        internal override void DrawOwn(WorldDraw wd) => wd.Geometry.Circle(Center, Radius, Vector3d.ZAxis);
        internal override string Describe() => $"CIRCLE {F(Center)} r={F(Radius)}";
    }

    public class Arc : Curve
    {
        public Arc() { }
        public Arc(Point3d center, double radius, double startAngle, double endAngle) { Center = center; Radius = radius; StartAngle = startAngle; EndAngle = endAngle; }
        public Arc(Point3d center, Vector3d normal, double radius, double startAngle, double endAngle) : this(center, radius, startAngle, endAngle) { }
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public double StartAngle { get; set; }
        public double EndAngle { get; set; }
        /// <summary>
        /// As with the normal argument in the constructor, the normal is fixed to Z here; AutoCAD
        /// arcs keep the normal they are given.
        /// </summary>
        public Vector3d Normal => Vector3d.ZAxis;
        /// <summary>Counter-clockwise sweep from the start to the end angle.</summary>
        public double TotalAngle { get { double a = (EndAngle - StartAngle) % (2 * Math.PI); return a <= 0 ? a + 2 * Math.PI : a; } }
        public override double Length => Radius * TotalAngle;
        public double ArcLength => Length;
        public override double Area { get { double t = TotalAngle; return Radius * Radius / 2 * (t - Math.Sin(t)); } }
        private Point3d At(double a) => Center + new Vector3d(Radius * Math.Cos(a), Radius * Math.Sin(a), 0);
        public override Point3d StartPoint { get => At(StartAngle); set { } }
        public override Point3d EndPoint { get => At(EndAngle); set { } }
        public override Extents3d GeometricExtents
        {
            get
            {
                var pts = new List<Point3d> { StartPoint, EndPoint };
                for (int k = 0; k < 4; k++)
                {
                    double a = k * Math.PI / 2, d = (a - StartAngle) % (2 * Math.PI);
                    if (d < 0) d += 2 * Math.PI;
                    if (d <= TotalAngle) pts.Add(At(a));
                }
                return Extents3d.Of(pts);
            }
        }
        public override void TransformBy(Matrix3d m)
        {
            Point3d s = StartPoint.TransformBy(m), e = EndPoint.TransformBy(m), c = Center.TransformBy(m);
            Radius = s.DistanceTo(c); Center = c;
            StartAngle = new Vector2d(s.X - c.X, s.Y - c.Y).Angle; EndAngle = new Vector2d(e.X - c.X, e.Y - c.Y).Angle;
        }
        internal override double DistanceTo(Point3d p)
        {
            double a = new Vector2d(p.X - Center.X, p.Y - Center.Y).Angle - StartAngle;
            a %= 2 * Math.PI; if (a < 0) a += 2 * Math.PI;
            return a <= TotalAngle ? Math.Abs(p.DistanceTo(Center) - Radius) : Math.Min(p.DistanceTo(StartPoint), p.DistanceTo(EndPoint));
        }
        internal override void DrawOwn(WorldDraw wd) => wd.Record($"arc {Center} r={Radius} {StartAngle}-{EndAngle}");
        internal override string Describe() => $"ARC {F(Center)} r={F(Radius)} {F(StartAngle)}-{F(EndAngle)}";
    }

    /// <summary>A light-weight polyline: 2D vertices with bulges and widths.</summary>
    public class Polyline : Curve
    {
        private List<double[]> v = new List<double[]>(); // x, y, bulge, start width, end width
        public Polyline() { }
        public Polyline(int vertices) { }
        internal override void CloneParts() { v = v.Select(a => (double[])a.Clone()).ToList(); }
        public int NumberOfVertices => v.Count;
        public double Elevation { get; set; }
        public double Thickness { get; set; }
        public Vector3d Normal => Vector3d.ZAxis;
        public override bool Closed { get; set; }
        public void AddVertexAt(int i, Point2d p, double bulge, double startWidth, double endWidth) =>
            v.Insert(i, new[] { p.X, p.Y, bulge, startWidth, endWidth });
        public void RemoveVertexAt(int i) => v.RemoveAt(i);
        public void SetPointAt(int i, Point2d p) { v[i][0] = p.X; v[i][1] = p.Y; }
        public Point2d GetPoint2dAt(int i) => new Point2d(v[i][0], v[i][1]);
        public Point3d GetPoint3dAt(int i) => new Point3d(v[i][0], v[i][1], Elevation);
        public double GetBulgeAt(int i) => v[i][2];
        public void SetBulgeAt(int i, double b) => v[i][2] = b;
        public double GetStartWidthAt(int i) => v[i][3];
        public double GetEndWidthAt(int i) => v[i][4];
        public void SetStartWidthAt(int i, double w) => v[i][3] = w;
        public void SetEndWidthAt(int i, double w) => v[i][4] = w;
        /// <summary>The common width of every segment, 0 when they differ.</summary>
        public double ConstantWidth
        {
            get => v.Count > 0 && v.All(a => a[3] == v[0][3] && a[4] == v[0][3]) ? v[0][3] : 0;
            set { foreach (var a in v) a[3] = a[4] = value; }
        }
        public override Point3d StartPoint { get => GetPoint3dAt(0); set => SetPointAt(0, new Point2d(value.X, value.Y)); }
        public override Point3d EndPoint
        {
            get => Closed ? StartPoint : GetPoint3dAt(v.Count - 1);
            set => SetPointAt(v.Count - 1, new Point2d(value.X, value.Y));
        }
        private int Segments => Closed ? v.Count : v.Count - 1;
        private double[] Next(int i) => v[(i + 1) % v.Count];
        /// <summary>Chord length, sweep angle and radius of segment i.</summary>
        private void Seg(int i, out double chord, out double sweep, out double radius)
        {
            var a = v[i]; var b = Next(i);
            chord = Math.Sqrt((b[0] - a[0]) * (b[0] - a[0]) + (b[1] - a[1]) * (b[1] - a[1]));
            sweep = 4 * Math.Atan(a[2]);
            radius = sweep == 0 ? 0 : chord / (2 * Math.Sin(Math.Abs(sweep) / 2));
        }
        public override double Length
        {
            get
            {
                double s = 0;
                for (int i = 0; i < Segments; i++) { Seg(i, out var c, out var t, out var r); s += t == 0 ? c : r * Math.Abs(t); }
                return s;
            }
        }
        /// <summary>Shoelace area of the vertices plus the circular segments the bulges add.</summary>
        public override double Area
        {
            get
            {
                double s = 0;
                for (int i = 0; i < v.Count; i++)
                {
                    var a = v[i]; var b = Next(i);
                    s += a[0] * b[1] - b[0] * a[1];
                }
                s /= 2;
                for (int i = 0; i < Segments; i++)
                {
                    Seg(i, out var c, out var t, out var r);
                    if (t != 0) s += Math.Sign(t) * r * r / 2 * (Math.Abs(t) - Math.Sin(Math.Abs(t)));
                }
                return Math.Abs(s);
            }
        }
        public override Extents3d GeometricExtents
        {
            get
            {
                var parts = new DBObjectCollection();
                ExplodeOwn(parts);
                var pts = new List<Point3d>();
                foreach (Entity e in parts) { pts.Add(e.GeometricExtents.MinPoint); pts.Add(e.GeometricExtents.MaxPoint); }
                if (pts.Count == 0) pts.AddRange(Enumerable.Range(0, v.Count).Select(GetPoint3dAt));
                return Extents3d.Of(pts);
            }
        }
        public override void TransformBy(Matrix3d m)
        {
            for (int i = 0; i < v.Count; i++) { var p = GetPoint3dAt(i).TransformBy(m); v[i][0] = p.X; v[i][1] = p.Y; }
        }
        /// <summary>One line or arc a segment.</summary>
        internal override void ExplodeOwn(DBObjectCollection parts)
        {
            for (int i = 0; i < Segments; i++)
            {
                Point3d a = GetPoint3dAt(i), b = GetPoint3dAt((i + 1) % v.Count);
                Seg(i, out var c, out var t, out var r);
                Curve e;
                if (t == 0) e = new Line(a, b);
                else
                {
                    var mid = new Point3d((a.X + b.X) / 2, (a.Y + b.Y) / 2, 0);
                    var n = new Vector3d(-(b.Y - a.Y), b.X - a.X, 0).GetNormal();
                    double h = r * Math.Cos(Math.Abs(t) / 2) * Math.Sign(t);
                    var cen = mid + n * h;
                    double sa = new Vector2d(a.X - cen.X, a.Y - cen.Y).Angle, ea = new Vector2d(b.X - cen.X, b.Y - cen.Y).Angle;
                    e = t > 0 ? new Arc(cen, r, sa, ea) : new Arc(cen, r, ea, sa);
                }
                e.Layer = Layer; e.Color = Color;
                parts.Add(e);
            }
        }
        internal override double DistanceTo(Point3d p)
        {
            var parts = new DBObjectCollection();
            ExplodeOwn(parts);
            return parts.Count == 0 ? p.DistanceTo(StartPoint) : parts.Cast<Entity>().Min(e => e.DistanceTo(p));
        }
        internal override void DrawOwn(WorldDraw wd) => wd.Geometry.Polyline(this, 0, v.Count - 1);
        internal override string Describe() => "LWPOLYLINE " + string.Join(" ", v.Select(a => $"({F(a[0])},{F(a[1])}" + (a[2] != 0 ? $" b={F(a[2])}" : "") + ")"))
            + (Closed ? " closed" : "") + (ConstantWidth != 0 ? $" w={F(ConstantWidth)}" : "");
    }

    public enum TextHorizontalMode { TextLeft = 0, TextCenter = 1, TextRight = 2, TextAlign = 3, TextMid = 4, TextFit = 5 }
    public enum TextVerticalMode { TextBase = 0, TextBottom = 1, TextVerticalMid = 2, TextTop = 3 }
    public enum AttachmentPoint
    {
        TopLeft = 1, TopCenter = 2, TopRight = 3, MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6,
        BottomLeft = 7, BottomCenter = 8, BottomRight = 9, TopMid = 2, MiddleMid = 5, BottomMid = 8
    }

    public class DBText : Entity
    {
        public Point3d Position { get; set; }
        public Point3d AlignmentPoint { get; set; }
        public string TextString { get; set; } = "";
        public double Height { get; set; } = 2.5;
        public double Rotation { get; set; }
        public double WidthFactor { get; set; } = 1;
        public double Oblique { get; set; }
        public double Thickness { get; set; }
        public TextHorizontalMode HorizontalMode { get; set; }
        public TextVerticalMode VerticalMode { get; set; }
        public bool IsDefaultAlignment => HorizontalMode == TextHorizontalMode.TextLeft && VerticalMode == TextVerticalMode.TextBase;
        public ObjectId TextStyleId { get; set; }
        public string TextStyleName
        {
            get => TextStyleId.Object is TextStyleTableRecord r ? r.Name : "Standard";
            set => TextStyleId = (Database ?? HostApplicationServices.WorkingDatabase).TextStyles[value];
        }
        /// <summary>Width estimated as for the graphics text style: 0.7 height a character, 1 for CJK.</summary>
        internal double TextWidth => new TextStyle { TextSize = Height, XScale = WidthFactor }.ExtentsBox(TextString, false, false, null).MaxPoint.X;
        /// <summary>The left end of the base line, whatever the alignment.</summary>
        internal Point3d BasePoint
        {
            get
            {
                if (IsDefaultAlignment) return Position;
                double dx = HorizontalMode == TextHorizontalMode.TextCenter || HorizontalMode == TextHorizontalMode.TextMid ? TextWidth / 2
                    : HorizontalMode == TextHorizontalMode.TextRight ? TextWidth : 0;
                double dy = VerticalMode == TextVerticalMode.TextTop ? Height : VerticalMode == TextVerticalMode.TextVerticalMid || HorizontalMode == TextHorizontalMode.TextMid ? Height / 2 : 0;
                double c = Math.Cos(Rotation), s = Math.Sin(Rotation);
                return AlignmentPoint - new Vector3d(dx * c - dy * s, dx * s + dy * c, 0);
            }
        }
        public override Extents3d GeometricExtents
        {
            get
            {
                var b = BasePoint; double c = Math.Cos(Rotation), s = Math.Sin(Rotation), w = TextWidth, h = Height;
                return Extents3d.Of(new[] { b, b + new Vector3d(w * c, w * s, 0), b + new Vector3d(-h * s, h * c, 0), b + new Vector3d(w * c - h * s, w * s + h * c, 0) });
            }
        }
        public override void TransformBy(Matrix3d m)
        {
            var dir = new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0).TransformBy(m);
            Position = Position.TransformBy(m); AlignmentPoint = AlignmentPoint.TransformBy(m);
            Height *= dir.Length; Rotation = new Vector2d(dir.X, dir.Y).Angle;
        }
        internal override void DrawOwn(WorldDraw wd) =>
            wd.Geometry.Text(BasePoint, Vector3d.ZAxis, new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0), Height, WidthFactor, Oblique, TextString);
        internal override string Describe() => $"TEXT \"{TextString}\" {F(IsDefaultAlignment ? Position : AlignmentPoint)} h={F(Height)}" + (Rotation != 0 ? $" rot={F(Rotation)}" : "");
    }

    public class AttributeDefinition : DBText
    {
        public string Tag { get; set; } = "";
        public string Prompt { get; set; } = "";
        public bool Constant { get; set; }
        public bool Invisible { get; set; }
        internal override string Describe() => $"ATTDEF {Tag}=" + base.Describe().Substring(5);
    }

    public class AttributeReference : DBText
    {
        public string Tag { get; set; } = "";
        public bool Invisible { get; set; }
        internal override string Describe() => $"ATTRIB {Tag}=" + base.Describe().Substring(5);
    }

    public class MText : Entity
    {
        public string Contents { get; set; } = "";
        /// <summary>Contents with the paragraph codes turned into line breaks.</summary>
        public string Text => Contents.Replace("\\P", "\r\n");
        public Point3d Location { get; set; }
        public double TextHeight { get; set; } = 2.5;
        public double Width { get; set; }
        public double Rotation { get; set; }
        public AttachmentPoint Attachment { get; set; } = AttachmentPoint.TopLeft;
        public ObjectId TextStyleId { get; set; }
        public string TextStyleName => TextStyleId.Object is TextStyleTableRecord r ? r.Name : "Standard";
        private string[] Lines => Text.Split(new[] { "\r\n" }, StringSplitOptions.None);
        /// <summary>
        /// The height is estimated from the line count here, so one line gives TextHeight and two
        /// give 8/3 of it, and widths come from the per-character estimate; AutoCAD measures the
        /// formatted text.
        /// </summary>
        public double ActualHeight => TextHeight * (Lines.Length * 5 - 2) / 3.0;
        public double ActualWidth => Lines.Max(l => new TextStyle { TextSize = TextHeight }.ExtentsBox(l, false, false, null).MaxPoint.X);
        public override Extents3d GeometricExtents
        {
            get
            {
                int a = (int)Attachment - 1;
                double x = Location.X - ActualWidth * (a % 3) / 2, top = Location.Y + ActualHeight * (a / 3) / 2;
                return new Extents3d(new Point3d(x, top - ActualHeight, 0), new Point3d(x + ActualWidth, top, 0));
            }
        }
        public override void TransformBy(Matrix3d m)
        {
            var dir = new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0).TransformBy(m);
            Location = Location.TransformBy(m); TextHeight *= dir.Length; Rotation = new Vector2d(dir.X, dir.Y).Angle;
        }
        /// <summary>One text a line.</summary>
        internal override void ExplodeOwn(DBObjectCollection parts)
        {
            var lines = Lines; var e = GeometricExtents;
            for (int i = 0; i < lines.Length; i++)
                parts.Add(new DBText { TextString = lines[i], Height = TextHeight, Layer = Layer, Color = Color, TextStyleId = TextStyleId,
                    Position = new Point3d(e.MinPoint.X, e.MaxPoint.Y - TextHeight - i * TextHeight * 5 / 3, 0) });
        }
        internal override string Describe() => $"MTEXT \"{Contents}\" {F(Location)} h={F(TextHeight)}";
    }

    public class Dimension : Entity
    {
        public Point3d TextPosition { get; set; }
        /// <summary>The text override: "" shows the measurement, "&lt;&gt;" stands for it.</summary>
        public string DimensionText { get; set; } = "";
        public double Dimlfac { get; set; } = 1;
        public string DimensionStyleName { get; set; } = "Standard";
        /// <summary>
        /// The measurement is always 0 here; in AutoCAD each dimension measures its own geometry.
        /// </summary>
        public virtual double Measurement => 0;
        internal virtual Point3d[] DefPoints => new[] { TextPosition };
        public override Extents3d GeometricExtents => Extents3d.Of(DefPoints.Concat(new[] { TextPosition }));
        /// <summary>
        /// Only the text position moves here; in AutoCAD the whole dimension, definition points
        /// included, is transformed.
        /// </summary>
        public override void TransformBy(Matrix3d m) => TextPosition = TextPosition.TransformBy(m);
        internal override string Describe() => $"DIMENSION {F(Measurement)} \"{DimensionText}\" text at {F(TextPosition)}";
    }

    public class BlockReference : Entity
    {
        public BlockReference(Point3d position, ObjectId blockTableRecord) { Position = position; BlockTableRecord = blockTableRecord; }
        public Point3d Position { get; set; }
        public double Rotation { get; set; }
        public Scale3d ScaleFactors { get; set; } = new Scale3d(1);
        public ObjectId BlockTableRecord { get; set; }
        public string Name => (BlockTableRecord.Object as BlockTableRecord)?.Name ?? "";
        public AttributeCollection AttributeCollection { get; private set; } = new AttributeCollection();
        internal override void CloneParts() { AttributeCollection = new AttributeCollection(); }
        /// <summary>
        /// Only ScaleFactors.X is used, as a uniform scale; AutoCAD scales by X, Y and Z
        /// separately.
        /// </summary>
        public Matrix3d BlockTransform =>
            Matrix3d.Displacement(Position - Point3d.Origin) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) * Matrix3d.Scaling(ScaleFactors.X, Point3d.Origin);
        /// <summary>The block's entities, placed.</summary>
        internal IEnumerable<Entity> Placed()
        {
            if (!(BlockTableRecord.Object is BlockTableRecord b)) yield break;
            foreach (ObjectId id in b)
                if (id.Object is Entity e && !(e is AttributeDefinition)) { var c = (Entity)e.Clone(); c.TransformBy(BlockTransform); yield return c; }
        }
        public override Extents3d GeometricExtents
        {
            get
            {
                var pts = new List<Point3d> { Position };
                foreach (var e in Placed()) { pts.Add(e.GeometricExtents.MinPoint); pts.Add(e.GeometricExtents.MaxPoint); }
                return Extents3d.Of(pts);
            }
        }
        public override void TransformBy(Matrix3d m)
        {
            var dir = new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0).TransformBy(m);
            Position = Position.TransformBy(m); Rotation = new Vector2d(dir.X, dir.Y).Angle; ScaleFactors = new Scale3d(ScaleFactors.X * dir.Length);
            foreach (ObjectId id in AttributeCollection) ((Entity)id.Object).TransformBy(m);
        }
        internal override void ExplodeOwn(DBObjectCollection parts) { foreach (var e in Placed()) parts.Add(e); }
        /// <summary>Replaces a dynamic block's anonymous definition by a plain one; the stand-in's are all plain.</summary>
        public void ConvertToStaticBlock() { }
        public void ConvertToStaticBlock(string name) { }
        internal override string Describe() => $"INSERT {Name} {F(Position)}" + (Rotation != 0 ? $" rot={F(Rotation)}" : "") + (ScaleFactors.X != 1 ? $" scale={F(ScaleFactors.X)}" : "");
    }

    public struct Scale3d
    {
        public Scale3d(double s) { X = Y = Z = s; }
        public Scale3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
    }

    public class AttributeCollection : IEnumerable
    {
        private readonly List<ObjectId> ids = new List<ObjectId>();
        public int Count => ids.Count;
        public ObjectId this[int i] => ids[i];
        /// <summary>Adds the attribute to the reference's drawing and to this list.</summary>
        public ObjectId AppendAttribute(AttributeReference a)
        {
            // The attribute goes into the working drawing, whatever drawing the reference is in;
            // in AutoCAD it joins the reference's own drawing.
            var id = HostApplicationServices.WorkingDatabase.Register(a);
            ids.Add(id);
            return id;
        }
        public IEnumerator GetEnumerator() => ids.GetEnumerator();
    }

    public class DBDictionary : DBObject, IEnumerable<DBDictionaryEntry>
    {
        private readonly List<DBDictionaryEntry> entries = new List<DBDictionaryEntry>();
        public int Count => entries.Count;
        public bool Contains(string key) => entries.Any(e => e.Key == key);
        public ObjectId SetAt(string key, DBObject o)
        {
            entries.RemoveAll(e => e.Key == key);
            var id = o.Database == null ? (Database ?? HostApplicationServices.WorkingDatabase).Register(o) : o.ObjectId;
            entries.Add(new DBDictionaryEntry(key, id));
            return id;
        }
        public void Remove(string key) => entries.RemoveAll(e => e.Key == key);
        public IEnumerator<DBDictionaryEntry> GetEnumerator() => entries.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public struct DBDictionaryEntry
    {
        public DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
        public string Key { get; }
        public ObjectId Value { get; }
    }

    public class SymbolTableRecord : DBObject
    {
        public string Name { get; set; } = "";
    }

    public class SymbolTable : DBObject, IEnumerable
    {
        private readonly List<ObjectId> ids = new List<ObjectId>();
        private SymbolTableRecord Find(string name) =>
            ids.Select(i => (SymbolTableRecord)i.Object).FirstOrDefault(r => !r.IsErased && string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));
        public bool Has(string name) => Find(name) != null;
        public ObjectId this[string name] => Find(name)?.ObjectId ?? throw new Runtime.Exception(ErrorStatus.KeyNotFound, name);
        public ObjectId Add(SymbolTableRecord r)
        {
            var id = (Database ?? HostApplicationServices.WorkingDatabase).Register(r);
            r.OwnerId = ObjectId;
            ids.Add(id);
            return id;
        }
        internal IEnumerable<T> Records<T>() => ids.Where(i => !i.IsErased).Select(i => i.Object).OfType<T>();
        public IEnumerator GetEnumerator() => ids.Where(i => !i.IsErased).GetEnumerator();
    }

    public class BlockTable : SymbolTable { }
    public class LayerTable : SymbolTable { }
    public class TextStyleTable : SymbolTable { }
    public class RegAppTable : SymbolTable { }
    public class RegAppTableRecord : SymbolTableRecord { }

    public class LayerTableRecord : SymbolTableRecord
    {
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByAci, 7);
        public bool IsOff { get; set; }
        public bool IsFrozen { get; set; }
        public bool IsLocked { get; set; }
    }

    public class TextStyleTableRecord : SymbolTableRecord
    {
        public string FileName { get; set; } = "txt.shx";
        public string BigFontFileName { get; set; } = "";
        public double XScale { get; set; } = 1;
        public double TextSize { get; set; }
        /// <summary>A TrueType face instead of a font file (typeface, bold, italic).</summary>
        public string Typeface { get; set; } = "";
        public bool Bold { get; set; }
        public bool Italic { get; set; }
    }

    public class BlockTableRecord : SymbolTableRecord, IEnumerable
    {
        public static string ModelSpace => "*Model_Space";
        public static string PaperSpace => "*Paper_Space";
        private readonly List<ObjectId> ids = new List<ObjectId>();
        public Point3d Origin { get; set; }
        public ObjectId AppendEntity(Entity e)
        {
            var db = Database ?? HostApplicationServices.WorkingDatabase;
            var id = db.Register(e);
            // A new text takes the drawing's current text style, as in AutoCAD.
            if (e is DBText t && t.TextStyleId.IsNull) t.TextStyleId = db.Textstyle;
            e.OwnerId = ObjectId;
            ids.Add(id);
            return id;
        }
        public IEnumerator GetEnumerator() => ids.Where(i => !i.IsErased).GetEnumerator();
        internal IEnumerable<Entity> Entities => ids.Where(i => !i.IsErased).Select(i => (Entity)i.Object);
    }

    public class Database : IDisposable
    {
        private long nextHandle = 0x20;
        public Database()
        {
            Register(Blocks = new BlockTable()); Register(Layers = new LayerTable()); Register(TextStyles = new TextStyleTable());
            Register(RegApps = new RegAppTable()); Register(NamedObjects = new DBDictionary());
            Blocks.Add(ModelSpaceRecord = new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
            Blocks.Add(new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
            Layers.Add(new LayerTableRecord { Name = "0" });
            Textstyle = TextStyles.Add(new TextStyleTableRecord { Name = "Standard" });
            TransactionManager = new TransactionManager(this);
        }
        /// <summary>
        /// Both flags are ignored here and a default drawing is always built; in AutoCAD, false for
        /// buildDefaultDrawing gives an empty database that is meant to be filled by reading a
        /// file.
        /// </summary>
        public Database(bool buildDefaultDrawing, bool noDocument) : this() { }
        internal BlockTable Blocks { get; }
        internal LayerTable Layers { get; }
        internal TextStyleTable TextStyles { get; }
        internal RegAppTable RegApps { get; }
        internal DBDictionary NamedObjects { get; }
        internal BlockTableRecord ModelSpaceRecord { get; }
        public ObjectId BlockTableId => Blocks.ObjectId;
        public ObjectId LayerTableId => Layers.ObjectId;
        public ObjectId TextStyleTableId => TextStyles.ObjectId;
        public ObjectId RegAppTableId => RegApps.ObjectId;
        public ObjectId NamedObjectsDictionaryId => NamedObjects.ObjectId;
        /// <summary>
        /// This is always model space here; in AutoCAD it follows the space of the active layout.
        /// </summary>
        public ObjectId CurrentSpaceId => ModelSpaceRecord.ObjectId;
        public TransactionManager TransactionManager { get; }
        public string Clayer { get; set; } = "0";
        public ObjectId Textstyle { get; set; }
        /// <summary>The model space entities still in the drawing.</summary>
        public IEnumerable<Entity> ModelSpace => ModelSpaceRecord.Entities;

        internal ObjectId Register(DBObject o)
        {
            if (o.Database != null) return o.ObjectId;
            o.Database = this;
            o.Handle = new Handle(nextHandle++);
            return o.ObjectId;
        }
        public void Dispose() { }
    }

    public static class HostApplicationServices
    {
        /// <summary>
        /// The property is read-only here and always gives the active document's drawing; AutoCAD
        /// lets code set WorkingDatabase to another database.
        /// </summary>
        public static Database WorkingDatabase => ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database;
    }

    public class Transaction : DisposableWrapper
    {
        internal Transaction(TransactionManager m) { manager = m; }
        private readonly TransactionManager manager;
        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased)
        {
            if (id.IsNull) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eNullObjectId");
            if (id.IsErased && !openErased) throw new Runtime.Exception(ErrorStatus.WasErased, "eWasErased");
            return id.Object;
        }
        /// <summary>
        /// The object is not tied to the transaction here, so Abort leaves it in the drawing; in
        /// AutoCAD, aborting removes objects the transaction added.
        /// </summary>
        public void AddNewlyCreatedDBObject(DBObject o, bool add) { if (!add) o.Erase(); }
        public void Commit() { manager.Top = null; }
        public void Abort() { manager.Top = null; }
        public TransactionManager TransactionManager => manager;
    }

    public class OpenCloseTransaction : Transaction
    {
        internal OpenCloseTransaction(TransactionManager m) : base(m) { }
    }

    public class TransactionManager
    {
        internal TransactionManager(Database db) { Database = db; }
        internal Database Database { get; }
        internal Transaction Top { get; set; }
        /// <summary>
        /// Each new transaction replaces Top instead of nesting, and ending any transaction clears
        /// Top. In AutoCAD transactions nest, and ending the inner one makes the outer one top
        /// again.
        /// </summary>
        public Transaction StartTransaction() => Top = new Transaction(this);
        public OpenCloseTransaction StartOpenCloseTransaction() => new OpenCloseTransaction(this);
        /// <summary>
        /// The object is returned with no transaction needed, unlike AutoCAD, where this goes
        /// through the top transaction.
        /// </summary>
        public DBObject GetObject(ObjectId id, OpenMode mode) => id.Object;
    }

    public class ObjectOverrule : Overrule
    {
        /// <summary>The default copies the object into the owner's drawing.</summary>
        public virtual DBObject DeepClone(DBObject dbObject, DBObject ownerObject, IdMapping idMap, bool isPrimary)
        {
            var c = (DBObject)dbObject.Clone();
            if (ownerObject is BlockTableRecord b && c is Entity e) { b.AppendEntity(e); if (idMap != null) idMap[dbObject.ObjectId] = c.ObjectId; }
            return c;
        }
    }

    public class TransformOverrule : Overrule
    {
        public virtual void Explode(Entity entity, DBObjectCollection entitySet) => entity.ExplodeOwn(entitySet);
        public virtual void TransformBy(Entity entity, Matrix3d transform) => entity.TransformBy(transform);
    }

    [Flags] public enum GetGripPointsFlags { GripPointsOnly = 1, CyclableGripsOnly = 2, DynamicDimMode = 4 }
    [Flags] public enum MoveGripPointsFlags { Polar = 1, Osnapped = 2, DynamicDimMode = 4 }

    public class GripData : DisposableWrapper
    {
        public Point3d GripPoint { get; set; }
    }

    public class GripDataCollection : List<GripData>
    {
    }

    public class GripOverrule : Overrule
    {
        /// <summary>The default offers the entity's own grips and moves the whole entity.</summary>
        public virtual void GetGripPoints(Entity entity, GripDataCollection grips, double curViewUnitSize, int gripSize, Vector3d curViewDir, GetGripPointsFlags bitFlags)
        { foreach (var p in entity.GripPointsOwn()) grips.Add(new GripData { GripPoint = p }); }
        /// <summary>
        /// AutoCAD's default passes the offset to the entity, which moves only the chosen grips,
        /// such as one end of a line.
        /// </summary>
        public virtual void MoveGripPointsAt(Entity entity, GripDataCollection grips, Vector3d offset, MoveGripPointsFlags bitFlags) => entity.TransformBy(Matrix3d.Displacement(offset));
    }
}
