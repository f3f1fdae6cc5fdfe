/*
 * Pairs a font shape with a scale and the index of its source character, and draws or hit-tests it
 * at a pen position.
 */
using System;
using Cad.TextRendering;
using Forming;

namespace Cad.TextRendering.Glyphs
{
    internal class GlyphPlacement
    {
        internal ShapeFont.Shape Glyph;
        internal float Scale;
        float advance;
        internal int Index;
        internal GlyphPlacement(ShapeFont.Shape glyph, float scale, int index = 0)
        {
            Glyph = glyph;
            Scale = scale;
            Index = index;
            // Advance is the shape's forward end point X times the scale, computed once here; a
            // null glyph keeps zero.
            if (Glyph != null) advance = Glyph.GetForwardEndPoint().X * Scale;
        }
        internal float GetAdvance()
        {
            return advance;
        }
        internal void Draw(Monitor monitor, float x, float y, MatrixF transform)
        {
            if (Glyph == null) return;
            Pointf endPoint;
            Shapes.GeneralShape path = Glyph.GetPath(false, out endPoint);
            if (path != null)
            {
                // The shape is first scaled and moved to the pen position, then the caller's
                // transform is applied on top.
                System.Drawing.Drawing2D.GraphicsPath graphicsPath = path.ToTransformedGraphicsPath(new MatrixF(Scale, 0, 0, Scale, x, y));
                graphicsPath.Transform((System.Drawing.Drawing2D.Matrix)transform);
                monitor.DrawPath(graphicsPath);
                graphicsPath.Dispose();
            }
        }
        internal int Hit(Boundf bound, float x, float y, MatrixF transform)
        {
            if (Glyph == null) return 0;
            Pointf endPoint;
            Shapes.GeneralShape path = Glyph.GetPath(false, out endPoint);
            // GlyphLine uses this count as an index into a three-slot array, so it must be 0, 1 or
            // 2.
            if (path != null) return path.CountBoundaryCrossings(bound, (MatrixF)new System.Drawing.Drawing2D.Matrix(Scale, 0, 0, Scale, x, y), transform);
            return 0;
        }
    }
}
