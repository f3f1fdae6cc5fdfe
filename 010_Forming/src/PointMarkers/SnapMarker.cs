/*
 * Base snap marker: a world location and a label, which DrawContent shows near the cursor.
 * WorldDraw draws in pixel offsets around the marker's device position; the default shape is an
 * orange square about 11 pixels wide, and subclasses pass their own label and shape.
 */
using System.Drawing;
using Forming;

namespace PointMarkers
{
    /// <summary>
    /// 点编辑
    /// </summary>
    class SnapMarker
    {
        public Pointf Location;
        public string Label;

        internal SnapMarker(Pointf location, string label)
        {
            Location = location;
            Label = label;
        }
        /// <summary>
        /// The public constructor uses the default label for this square marker.
        /// </summary>
        public SnapMarker(Pointf location)
        {
            Location = location;
            Label = "端点";
        }

        public virtual void WorldDraw(Grap g)
        {
            int s = 5;
            var pts = new Point[]{
                new Point(-s,-s),
                new Point(s+1,-s),
                new Point(s+1,s+1),
                new Point(-s,s+1)};
            g.DrawPolygon(Color.FromArgb(255, 127, 0), 2, pts);
        }
    }
}
