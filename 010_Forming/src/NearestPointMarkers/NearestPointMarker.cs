/*
 * Snap marker with its own label that draws a closed orange hourglass through the four corners of
 * an 11-pixel box, at 2 pixels width.
 */
using System.Drawing;
using Forming;
using PointMarkers;

namespace NearestPointMarkers
{
    class NearestPointMarker : SnapMarker
    {
        public NearestPointMarker(Pointf location) : base(location, "最近点") { }

        public override void WorldDraw(Grap g)
        {
            int s = 5;
            var pts = new Point[]{
                new Point(-s,-s),
                new Point(s+1,s+1),
                new Point(-s-1,s+1),
                new Point(s,-s)};
            g.DrawPolygon(Color.FromArgb(255, 127, 0), 2, pts);
        }
    }
}
