/*
 * Snap marker with its own label that draws an orange X of two 2-pixel diagonals about 11 pixels
 * across, centered on the marker's device position.
 */
using System.Drawing;
using Forming;
using PointMarkers;

namespace IntersectionMarkers
{
    /// <summary>
    /// 点编辑
    /// </summary>
    class IntersectionMarker : SnapMarker
    {
        public IntersectionMarker(Pointf location) : base(location, "交点") { }

        public override void WorldDraw(Grap g)
        {
            int s = 5;
            var pts = new Point[]{
                new Point(-s,-s),
                new Point(s+1,-s),
                new Point(s,s),
                new Point(-s,s+1)};
            g.DrawLine(Color.FromArgb(255, 127, 0), 2, pts[0], pts[2]);
            g.DrawLine(Color.FromArgb(255, 127, 0), 2, pts[1], pts[3]);
        }
    }
}
