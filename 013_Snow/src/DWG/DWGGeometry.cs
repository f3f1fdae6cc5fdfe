/*
 * Records drawing calls as entities in a WW.Cad DxfModel so a scene can be saved as a DWG file.
 * Callers pass each Grand entity to Draw, which sets the current color and layer and then lets the
 * entity call back into the DrawLine, DrawPolyline, DrawString, DrawCircle and DrawArc overrides.
 * Those overrides transform points by the current world matrix and add the result through
 * AddEntity, which stamps on the color and layer held in mColor and LAYER. PushMatrix, Translated,
 * Rotated, Scaled and PopMatrix change world between calls. When the GMode.NotDWG flag is set in
 * Mode, the drawing overrides return without adding anything, and Write saves the model only when
 * it holds at least one entity.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Grand;
using WW.Cad.IO;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WW.Cad.Model.Tables;
using WW.Math;

namespace Snow.DWG
{
    class DWGGeometry : Geometry
    {
        /// <summary>
        /// Current transform applied to points before they are stored. NEE starts it as
        /// Matrax3d.Normal, and Translated, Rotated, Scaled and PopMatrix replace it.
        /// </summary>
        private Matrax3d world;

        private DxfModel model;
        private DxfTextStyle textStyle;
        /// <summary>
        /// Layer that Draw sets from the entity's Layer name. It is kept for every later AddEntity
        /// call until the next Draw; null leaves each new entity's own layer untouched.
        /// </summary>
        private DxfLayer LAYER;

        /// <summary>
        /// True when the NotDWG bit is set in the base Mode. The drawing overrides test it first
        /// and skip all output.
        /// </summary>
        private bool NotDraw => (Mode & GMode.NotDWG) == GMode.NotDWG;
        /// <summary>
        /// World matrices saved by PushMatrix for PopMatrix to restore.
        /// </summary>
        private Stack<Matrax3d> worlds = new Stack<Matrax3d>();

        /// <summary>
        /// Takes the dimension type table from the SnowDraw, so GetDimType can build dimension
        /// styles from its entries.
        /// </summary>
        internal DWGGeometry(SnowDraw sd)
            : base(sd.DimTypeS)
        {
            NEE();
        }

        /// <summary>
        /// Passes no dimension table to the base.
        /// </summary>
        internal DWGGeometry()
            : base(default(Dictionary<string, DimType>))
        {
            NEE();
        }

        /// <summary>
        /// Setup shared by both constructors: an identity world matrix, a new AutoCAD 2018 model,
        /// and a text style with SHX main and big fonts. The style is registered in the model
        /// because DrawString and every dimension style reference it.
        /// </summary>
        void NEE()
        {
            world = Matrax3d.Normal;
            model = new DxfModel(DxfVersion.AutoCad2018);
            textStyle = new DxfTextStyle("EJ_TEXT", "Tssdeng.shx");
            textStyle.BigFontFilename = "gbcbig.shx";
            model.TextStyles.Add(textStyle);
        }

        internal void SetVect()
        {

        }

        /// <summary>
        /// Saves the model to pth with DwgWriter. Nothing is written when no entity has been added,
        /// even if layers or dimension styles were created.
        /// </summary>
        internal void Write(string pth, Point3d minPt, Point3d maxPt)
        {
            if (model.Entities.Count == 0)
                return;

            DwgWriter.Write(pth, model);
        }

        /// <summary>
        /// Color and layer must be set before e.Draw runs, because the callbacks it triggers read
        /// mColor and LAYER inside AddEntity.
        /// </summary>
        internal void Draw(Entity e)
        {
            SetColor(e.Color);
            LAYER = GetLayer(e.Layer);
            e.Draw(this);
        }

        /// <summary>
        /// Returns the model's dimension style named n, creating and registering it on first use so
        /// repeated names share one style. New settings come from DimS[n] when the table exists and
        /// holds n, and otherwise from a fresh DimType.
        /// </summary>
        DxfDimensionStyle GetDimType(string n)
        {
            if (model.DimensionStyles.Contains(n))
                return model.DimensionStyles[n];
            var h = DimS == null ? new DimType() : DimS.ContainsKey(n) ? DimS[n] : new DimType();
            DxfDimensionStyle ds = new DxfDimensionStyle(model);
            ds.Name = n;
            ds.ExtensionLineOffset = h.StartOff;
            ds.LinearScaleFactor = h.Proportion;
            ds.ArrowSize = h.ArrowSize;
            ds.ExtensionLineExtension = h.BorderLen;
            ds.DimensionLineExtension = h.LineLen;
            ds.TextStyle = textStyle;
            ds.TextHeight = h.TextHeight;
            ds.DimensionLineGap = h.TextOff;
            model.DimensionStyles.Add(ds);
            return ds;
        }

        /// <summary>
        /// Returns null for a blank name, the existing layer when the model already has one named
        /// n, or else a new layer that is added to the model.
        /// </summary>
        DxfLayer GetLayer(string n)
        {
            if (string.IsNullOrWhiteSpace(n))
                return null;
            if (model.Layers.Contains(n))
                return model.Layers[n];
            DxfLayer l = new DxfLayer(n);
            model.Layers.Add(l);
            return l;
        }

        EntityColor mColor = WW.Cad.Model.Entities.EntityColors.White;

        /// <summary>
        /// Each entity added here takes the current color, and the current layer when one is set.
        /// </summary>
        private void AddEntity(DxfEntity e)
        {
            e.Color = mColor;
            if (LAYER != null)
                e.Layer = LAYER;
            model.Entities.Add(e);
        }


        /// <summary>
        /// Builds a rotated linear dimension from three transformed points with z forced to 0. It
        /// adds to model.Entities directly, so the current color and layer are not applied.
        /// </summary>
        void Add_DbRotatedDim(DbRotatedDim d)
        {
            Point2d sp = world * d.StartPoint;
            Point2d ep = world * d.EndPoint;
            Point2d fp = world * d.FangPoint;
            DxfDimension.Linear dm = new DxfDimension.Linear(GetDimType(d.TypeName));
            dm.ExtensionLine1StartPoint = new WW.Math.Point3D(sp.X, sp.Y, 0);
            dm.ExtensionLine2StartPoint = new WW.Math.Point3D(ep.X, ep.Y, 0);
            dm.DimensionLineLocation = new WW.Math.Point3D(fp.X, fp.Y, 0);
            dm.Rotation = d.Angle;
            dm.Text = d.Text;
            model.Entities.Add(dm);
        }

        public override void DrawLine(double x1, double y1, double x2, double y2)
        {
            if (NotDraw) return;
            DrawLine(new Point2d(x1, y1), new Point2d(x2, y2));
        }

        /// <summary>
        /// Both endpoints pass through world before the DxfLine is created.
        /// </summary>
        public override void DrawLine(Point2d sp, Point2d ep)
        {
            if (NotDraw) return;
            sp = world * sp;
            ep = world * ep;
            DxfLine l = new DxfLine(new WW.Math.Point2D(sp.X, sp.Y), new WW.Math.Point2D(ep.X, ep.Y));
            AddEntity(l);
        }

        /// <summary>
        /// A line with widths is stored as an open two-vertex lightweight polyline. The start and
        /// end widths sit on the first vertex, which governs the segment to the second vertex.
        /// </summary>
        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW)
        {
            if (NotDraw) return;
            sp = world * sp;
            ep = world * ep;
            DxfLwPolyline l = new DxfLwPolyline();
            var vs = new DxfLwPolyline.Vertex[2];
            vs[0] = new DxfLwPolyline.Vertex(new WW.Math.Point2D(sp.X, sp.Y), startW, endW);
            vs[1] = new DxfLwPolyline.Vertex(new WW.Math.Point2D(ep.X, ep.Y), 0);
            l.Vertices.AddRange(vs);
            l.Closed = false;
            AddEntity(l);
        }

        public override void DrawLine(Point3d sp, Point3d ep)
        {
            if (NotDraw) return;
            sp = world * sp;
            ep = world * ep;
            DxfLine l = new DxfLine(new WW.Math.Point3D(sp.X, sp.Y, sp.Z), new WW.Math.Point3D(ep.X, ep.Y, ep.Z));
            AddEntity(l);
        }

        /// <summary>
        /// Each point is transformed and stored as a plain vertex, and the polyline gets a constant
        /// width of 1.
        /// </summary>
        public override void DrawPolyline(IList<Point2d> ps, bool close)
        {
            if (NotDraw) return;
            var l = new DxfLwPolyline();
            var vs = new DxfLwPolyline.Vertex[ps.Count];
            for (int i = 0; i < ps.Count; i++)
            {
                var p = world * ps[i];
                vs[i] = new DxfLwPolyline.Vertex(p.X, p.Y);
            }
            l.Vertices.AddRange(vs);
            l.ConstantWidth = 1;
            l.Closed = close;
            AddEntity(l);
        }

        public override void DrawPolyline(IList<Point2d> ps, double wide, bool close)
        {
            if (NotDraw) return;
            var l = new DxfLwPolyline();
            var vs = new DxfLwPolyline.Vertex[ps.Count];
            for (int i = 0; i < ps.Count; i++)
            {
                var p = world * ps[i];
                vs[i] = new DxfLwPolyline.Vertex(p.X, p.Y);
            }
            l.Vertices.AddRange(vs);
            l.ConstantWidth = wide;
            l.Closed = close;
            AddEntity(l);
        }

        /// <summary>
        /// Works like the 2D overload, but only X and Y of each transformed point are kept, so z is
        /// dropped.
        /// </summary>
        public override void DrawPolyline(IList<Point3d> ps, bool close)
        {
            if (NotDraw) return;
            var l = new DxfLwPolyline();
            var vs = new DxfLwPolyline.Vertex[ps.Count];
            for (int i = 0; i < ps.Count; i++)
            {
                var p = world * ps[i];
                vs[i] = new DxfLwPolyline.Vertex(p.X, p.Y);
            }
            l.Vertices.AddRange(vs);
            l.ConstantWidth = 1;
            l.Closed = close;
            AddEntity(l);
        }

        /// <summary>
        /// Vertices keep each PolyPoint's C value and are used without passing through world.
        /// DrawArc with a width therefore transforms its points before calling here.
        /// </summary>
        public override void DrawPolyline(IList<PolyPoint> ps, double wide, bool close)
        {
            if (NotDraw) return;
            var l = new DxfLwPolyline();
            var vs = new DxfLwPolyline.Vertex[ps.Count];
            for (int i = 0; i < ps.Count; i++)
                vs[i] = new DxfLwPolyline.Vertex(new WW.Math.Point2D(ps[i].X, ps[i].Y), ps[i].C);
            l.Vertices.AddRange(vs);
            l.ConstantWidth = wide;
            l.Closed = close;
            AddEntity(l);
        }

        public override void DrawPolygon(Polygon ps, int mod)
        {
            if (NotDraw) return;
        }

        public override void DrawPolygonList(PolygonList ps, int mod)
        {
            if (NotDraw) return;
        }

        public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (NotDraw) return;
            pt = world * pt;
            // The point is transformed before the blank-text check, so blank text still adds
            // nothing.
            if (string.IsNullOrWhiteSpace(txt))
                return;
            var l = new DxfText(txt, new WW.Math.Point3D(pt.X, pt.Y, pt.Z), H);
            l.Thickness = 0.4;
            l.WidthFactor = Xz;
            l.Rotation = A;
            l.Style = textStyle;
            // Alignment bits choose an offset. Bit 1 uses half the string width and bit 2 the full
            // width; bit 4 uses half the height H and bit 8 the full height. The offset is
            // subtracted from the insertion point to give AlignmentPoint1.
            if (alignment != 0)
            {
                var w = 0d;
                var h = 0d;
                if ((alignment & 1) > 0)
                {
                    w = GetStringWidth(txt, H, Xz) / 2;
                }
                else if ((alignment & 2) > 0)
                {
                    w = GetStringWidth(txt, H, Xz);
                }

                if ((alignment & 4) > 0)
                {
                    h = H / 2;
                }
                else if ((alignment & 8) > 0)
                {
                    h = H;
                }
                // The width part runs along (cos A, sin A) and the height part along its Rotate90
                // perpendicular. Example: A = 0, alignment 1 and a string width of 10 give w = 5
                // and h = 0, so AlignmentPoint1 = (pt.X − 5, pt.Y).
                var f = new Vector2d(System.Math.Cos(A), System.Math.Sin(A));
                var x = f * w + f.Rotate90() * h;
                l.AlignmentPoint1 = new WW.Math.Point3D(pt.X - x.X, pt.Y - x.Y, pt.Z);
            }
            AddEntity(l);
        }

        /// <summary>
        /// DbMText splits the text into single-line DbText entities, and each one is drawn through
        /// DrawString. World is therefore applied per line there, not to pt here. The loop cast
        /// expects every exploded entity to be a DbText, and nothing is drawn when Explode returns
        /// false.
        /// </summary>
        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (NotDraw) return;
            var m = new DbMText(pt, txt, H, alignment, A, Xz);
            var ts = new List<Entity>();
            if (m.Explode(ts))
            {
                foreach (DbText t in ts)
                {
                    DrawString(t.Text, t.Point, t.Height, t.Angle, t.XScale, t.Alignment);
                }
            }
        }

        /// <summary>
        /// Only the centre is transformed; r is stored as given, so a Scaled matrix does not change
        /// the radius.
        /// </summary>
        public override void DrawCircle(Point3d pt, double r)
        {
            if (NotDraw) return;
            pt = world * pt;
            var c = new DxfCircle(new Point3D(pt.X, pt.Y, pt.Z), r);
            AddEntity(c);
        }

        /// <summary>
        /// The endpoints are transformed first, then Arc2d.CreatorArc builds the arc from them and
        /// tu; a null result draws nothing. The DxfArc takes that arc's centre, radius and angles,
        /// with z set to 0.
        /// </summary>
        public override void DrawArc(Point2d sp, Point2d ep, double tu)
        {
            if (NotDraw) return;
            sp = world * sp;
            ep = world * ep;
            var en = Grand.Arc2d.CreatorArc(sp, ep, tu);
            if (en == null)
                return;
            Grand.Arc2d ee = (Grand.Arc2d)en;
            var c = new DxfArc(new Point3D(ee.Circle.X, ee.Circle.Y, 0), ee.Radius, ee.StartAngle, ee.EndAngle);
            AddEntity(c);
        }


        /// <summary>
        /// Drawn as an open two-vertex polyline whose first vertex carries tu. The points are
        /// transformed here because the PolyPoint overload of DrawPolyline does not apply world.
        /// </summary>
        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide)
        {
            if (NotDraw) return;
            sp = world * sp;
            ep = world * ep;
            var ps = new PolyPoint[] { new PolyPoint(sp.X, sp.Y, tu), new PolyPoint(ep.X, ep.Y, 0) };
            this.DrawPolyline(ps, wide, false);
        }

        /// <summary>
        /// The centre is transformed, while the radius and both angles are passed unchanged.
        /// </summary>
        public override void DrawArc(Point3d circle, double r, double startangle, double endangle)
        {
            if (NotDraw) return;
            circle = world * circle;
            var c = new DxfArc(new Point3D(circle.X, circle.Y, circle.Z), r, startangle, endangle);
            AddEntity(c);
        }

        public override void DrawCylinder(Point3d sp, Point3d ep, double sr, double er)
        {
            if (NotDraw) return;
        }

        public override void FillCircle(Point3d pt, double r)
        {
            if (NotDraw) return;
        }

        public override void FillPolyline(IList<Point2d> ps)
        {
            if (NotDraw) return;
        }

        public override void FillPolyline(IList<Point2d> ps, int type, double zoom)
        {
        }

        public override void FillPolyline(IList<Point2d> ps, double h, bool close)
        {
            if (NotDraw) return;
        }

        public override void EditText(object data)
        {
            if (NotDraw) return;
        }

        public override void StartName(object data)
        {
            if (NotDraw) return;
        }

        public override void EndName()
        {
            if (NotDraw) return;
        }

        /// <summary>
        /// Restores the most recently pushed matrix. A Pop on an empty stack keeps the current
        /// matrix.
        /// </summary>
        public override void PopMatrix()
        {
            if (worlds.Count == 0) return;
            world = worlds.Pop();
        }

        public override void PushMatrix()
        {
            worlds.Push(world);
        }

        /// <summary>
        /// A zero angle leaves world as it is. Otherwise the rotation is multiplied onto the right
        /// of world, the same way as scales and translations.
        /// </summary>
        public override void Rotated(Vector3d n, double a)
        {
            if (a == 0) return;
            world = world * Matrax3d.CreateRotate(n, a);
        }

        public override void Scaled(double x, double y, double z)
        {
            world = world * Matrax3d.CreateScaled(x, y, z);
        }

        public override void Translated(Point3d pt)
        {
            world = world * Matrax3d.CreateTranslated(new Vector3d(pt.X, pt.Y, pt.Z));
        }

        /// <summary>
        /// Packs the bytes as 0xRRGGBB and stores them as a ByColor true color for later AddEntity
        /// calls. Example: r = 255, g = 128, b = 0 gives 0xFF8000.
        /// </summary>
        public override void SetColor(byte r, byte g, byte b)
        {
            mColor = EntityColor.CreateFromRgb(ColorType.ByColor, r << 16 | g << 8 | b);
        }

        /// <summary>
        /// Alpha is ignored; the packing matches the three-byte overload.
        /// </summary>
        public override void SetColor(byte r, byte g, byte b, byte a)
        {
            mColor = EntityColor.CreateFromRgb(ColorType.ByColor, r << 16 | g << 8 | b);
        }

        /// <summary>
        /// Uses the full ToArgb value, so the alpha byte sits above the RGB bytes.
        /// </summary>
        public override void SetColor(Color c)
        {
            mColor = EntityColor.CreateFromRgb(ColorType.ByColor, c.ToArgb());
        }

    }
}
