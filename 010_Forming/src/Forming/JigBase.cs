/*
 * Jigs draw temporary feedback from a fixed anchor to the current cursor world point; DrawContent
 * calls the active one on each paint.
 */
using System.Drawing;
using Rendering;

namespace Forming
{
    public abstract class DrawJig
    {
        public abstract void WorldDraw(Pointf pt, Monitor g);
    }

    public class RubberLineJig : DrawJig
    {
        internal Pointf Anchor;

        public RubberLineJig(Pointf pt)
        {
            Anchor = pt;
        }

        public override void WorldDraw(Pointf pt, Monitor g)
        {
            // A white rubber-band line from the anchor to the cursor.
            g.SetColor(Color.White);
            g.DrawLine(Anchor, pt);
        }
    }

    public class BoundsJig : DrawJig
    {
        public Pointf Point;

        public BoundsJig(Pointf pt)
        {
            Point = pt;
        }

        public override void WorldDraw(Pointf pt, Monitor monitor)
        {
            // Expects a GraphicsRenderer and draws straight onto its canvas; the as-cast yields
            // null for any other Monitor.
            var renderer = monitor as GraphicsRenderer;
            var gp = renderer.Canvas;
            var bound = new Boundf(Point, pt);
            // Green when the anchor is right of the cursor, blue otherwise, both at alpha 100 so
            // figures show through.
            var color = Point.X > pt.X ? Color.FromArgb(100, 0, 255, 0) : Color.FromArgb(100, 0, 0, 255);
            using (var brush = new SolidBrush(color))
            {
                gp.FillRectangle(brush, new RectangleF(bound.MinX, bound.MinY, bound.Width, bound.Height));
                gp.DrawRectangle(Pens.White, bound.MinX, bound.MinY, bound.Width, bound.Height);
            }
        }
    }
}
