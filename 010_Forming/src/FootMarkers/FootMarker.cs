/*
 * Snap marker with its own label that draws, in orange around the marker's device position, a
 * 2-pixel right-angle outline with 16-pixel legs and a smaller 1-pixel corner inside it.
 */
using System.Drawing;
using Forming;
using PointMarkers;

namespace FootMarkers
{
    class FootMarker : SnapMarker
    {
        public FootMarker(Pointf location) : base(location, "垂足") { }

        public override void WorldDraw(Grap g)
        {
            int s = 8;
            var pts = new Point[]{
                new Point(-s,-s),
                new Point(-s,s),
                new Point(s,s)};
            g.DrawLines(Color.FromArgb(255, 127, 0), 2, pts);
            pts = new Point[]{
                new Point(-s,0),
                new Point(0,0),
                new Point(0,s)};
            g.DrawLines(Color.FromArgb(255, 127, 0), 1, pts);
        }
    }
}
