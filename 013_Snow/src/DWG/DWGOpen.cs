using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grand;
using WW.Cad.IO;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WW.Cad.Model.Tables;

namespace Snow.DWG
{
    /// <summary>
    /// Reads a drawing file through CadLib into Snow's dimension types and Db entities: lines,
    /// polylines with bulges, texts, circles, arcs and linear dimensions, with their layers and
    /// colours. Other kinds of entity are left out.
    /// </summary>
    internal class DWGOpen
    {
        private DxfModel model;

        /// <summary>
        /// Prepares the library before each use. The DXF library needs no set-up, so this does
        /// nothing.
        /// </summary>
        internal static void DFilel()
        {
        }

        /// <summary>False when the file cannot be read as a drawing.</summary>
        internal bool Open(string path)
        {
            DFilel();
            try
            {
                model = CadReader.Read(path);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        internal void ReadDimensionStyle(Dictionary<string, DimType> dims)
        {
            foreach (DxfDimensionStyle ds in model.DimensionStyles)
            {
                var h = new DimType();
                h.StartOff = ds.ExtensionLineOffset;
                h.Proportion = ds.LinearScaleFactor;
                h.ArrowSize = (int)Math.Round(ds.ArrowSize);
                h.BorderLen = (int)Math.Round(ds.ExtensionLineExtension);
                h.LineLen = (int)Math.Round(ds.DimensionLineExtension);
                h.TextHeight = ds.TextHeight;
                h.TextOff = ds.DimensionLineGap;
                dims[ds.Name] = h;
            }
        }

        internal void ReadEntityS(List<Entity> es)
        {
            foreach (DxfEntity d in model.Entities)
            {
                Entity e = ToEntity(d);
                if (e == null) continue;
                // Layer "0" is Snow's unnamed layer.
                string layer = d.Layer == null ? "" : d.Layer.Name;
                e.Layer = layer == "0" ? "" : layer;
                EntityColor c = d.Color;
                if (c == null || c.ColorType == ColorType.ByLayer || c.ColorIndex == 256 || c.ColorIndex == 0)
                    c = d.Layer != null ? d.Layer.Color : EntityColors.White;
                e.Color = Color.FromArgb(255, Color.FromArgb(c.Rgb));
                es.Add(e);
            }
        }

        static Point3d P(WW.Math.Point3D p)
        {
            return new Point3d(p.X, p.Y, p.Z);
        }

        static Entity ToEntity(DxfEntity d)
        {
            switch (d)
            {
                case DxfLine l:
                    return new DbLine(P(l.Start), P(l.End));
                case DxfLwPolyline pl:
                    return new DbPolyline(pl.Vertices.Select(v => new PolyPoint(v.Position.X, v.Position.Y, v.Bulge)).ToList(), pl.ConstantWidth, pl.Closed);
                case DxfText t:
                    // A text with a second point starts there (see DWGGeometry.DrawString).
                    return new DbText(P(t.AlignmentPoint1 ?? t.Position), t.Text, t.Height, 0, t.Rotation, t.WidthFactor);
                case DxfCircle c:
                    return new DbCircle(P(c.Center), c.Radius);
                case DxfArc a:
                    return new DbArc(P(a.Center), a.Radius, a.StartAngle, a.EndAngle);
                case DxfDimension.Linear dm:
                    var r = new DbRotatedDim(P(dm.ExtensionLine1StartPoint).To2d(), P(dm.ExtensionLine2StartPoint).To2d());
                    r.FangPoint = P(dm.DimensionLineLocation).To2d();
                    r.Angle = dm.Rotation;
                    r.Text = string.IsNullOrEmpty(dm.Text) ? null : dm.Text;
                    r.TypeName = dm.DimensionStyle != null ? dm.DimensionStyle.Name : null;
                    return r;
            }
            return null;
        }
    }
}
