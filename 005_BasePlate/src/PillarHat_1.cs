using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// Template of a pillar hat (柱帽) in section: a column 600 wide under a hat that widens at 45°
    /// over 450 to the underside of a 250 slab. The outline's corners are shared points of one
    /// list; on each side a hat bar wraps from the column face over the slope into the slab at a
    /// cover of 40 (a Mo_Baozhu, its corners those of the outline).
    /// </summary>
    class PillarHat_1 : MoDataBase
    {
        const double C = 300, H = 450, T = 250, Col = 900, Slab = 600;
        readonly Mo_PointList corners = new Mo_PointList();
        readonly List<Mo_Point> outline = new List<Mo_Point>();
        readonly Mo_Baozhu[] bars = new Mo_Baozhu[2];

        public PillarHat_1()
        {
            double w = C + H;
            foreach (var p in new[] { new Point2d(-C, -Col), new Point2d(-C, 0), new Point2d(-w, H), new Point2d(-w - Slab, H), new Point2d(-w - Slab, H + T),
                new Point2d(w + Slab, H + T), new Point2d(w + Slab, H), new Point2d(w, H), new Point2d(C, 0), new Point2d(C, -Col) })
                outline.Add(corners.Add(p));
            // Left bar runs up the left face (the hat on its right), right bar up the right face.
            bars[0] = new Mo_Baozhu(outline[0], outline[3]) { Pan = 40 };
            bars[0].Points.AddRange(new[] { outline[1], outline[2] });
            bars[1] = new Mo_Baozhu(outline[9], outline[6]) { Pan = -40 };
            bars[1].Points.AddRange(new[] { outline[8], outline[7] });
        }

        internal override void Draw(Geometry g)
        {
            g.SetColor(Color.White);
            g.DrawPolyline(outline.Select(m => new Point2d(m.X, m.Y)).ToList(), false);
            g.SetColor(Color.Red);
            foreach (var b in bars)
                // The bar runs Pan to the right of its corners (left when negative).
                g.DrawPolyline(Utility.OffsetPolyline(new[] { b.SP }.Concat(b.Points).Concat(new[] { b.EP }).Select(m => new Point2d(m.X, m.Y)).ToList(), -b.Pan, 0), 20, false);
        }
    }
}
