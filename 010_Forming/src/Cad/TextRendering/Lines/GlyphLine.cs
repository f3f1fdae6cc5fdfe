/*
 * Holds one line of glyph placements and walks them left to right, adding each advance to the pen
 * x, to draw, measure, hit-test and shade a selection. Lines built by TextFontLoader.BuildLines
 * end with a null placement, which keeps the array non-empty and gives the end-of-line index a
 * position.
 */
using System;
using System.Linq;
using Cad.TextRendering;
using Cad.TextRendering.Glyphs;
using Forming;

namespace Cad.TextRendering.Lines
{
    internal class GlyphLine
    {
        GlyphPlacement[] glyphs;

        internal float TotalAdvance()
        {
            return glyphs.Sum(x => x.GetAdvance());
        }
        internal void DrawRuns(Monitor monitor, float x, float y, MatrixF transform) {
            foreach (GlyphPlacement glyph in glyphs)
            {
                // Null placements are skipped; their advance is zero, so the pen position is
                // unaffected.
                if (glyph.Glyph == null) continue;
                glyph.Draw(monitor, x, y, transform);
                x += glyph.GetAdvance();
            }
        }
        internal void DrawHighlight(Rendering.GraphicsRenderer renderer, float x, float y, MatrixF transform, int selectionStart, int selectionEnd, float height)
        {
            // The selection is clamped to this line's index range. For example, selection 3..7 on
            // a line holding indices 5..9 gives first 5 and last 7, and the shading runs from the
            // left edge of glyph 5 to the left edge of glyph 7.
            int first = Math.Max(selectionStart, glyphs[0].Index);
            int last = Math.Min(selectionEnd, glyphs[glyphs.Length - 1].Index);
            if (first <= last)
            {
                float startX = x;
                float endX = x;
                for (int m = 0; m < glyphs.Length; m++)
                {
                    // If no placement carries this index, as happens for a skipped carriage
                    // return, the sum runs over the whole line.
                    if (glyphs[m].Index == first) break;
                    startX += glyphs[m].GetAdvance();
                }
                for (int m = 0; m < glyphs.Length; m++)
                {
                    if (glyphs[m].Index == last) break;
                    endX += glyphs[m].GetAdvance();
                }
                // An empty range draws a white caret line instead of a box. Both cases shift left
                // by 5% of the height, for example 0.5 units for height 10.
                if (startX == endX)
                {
                    startX -= height * 0.05f;
                    Pointf top = transform * new Pointf(startX, y), bottom = transform * new Pointf(startX, y + height);
                    renderer.SetColor(System.Drawing.Color.White);
                    renderer.DrawLine(top, bottom);
                }
                else
                {

                    startX -= height * 0.05f;
                    System.Drawing.PointF[] corners = {
(System.Drawing.PointF)(transform * new Pointf(startX, y)),
                        (System.Drawing.PointF)(transform * new Pointf(startX, y + height)),
                        (System.Drawing.PointF)(transform * new Pointf(endX, y + height)),
                        (System.Drawing.PointF)(transform * new Pointf(endX, y)) 
};
                    System.Drawing.SolidBrush brush = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(100, System.Drawing.Color.DarkCyan));
                    renderer.Canvas.FillPolygon(brush, corners);
                    brush.Dispose();
                }
            }
        }
        internal GlyphPlacement GetGlyph(int index)
        {
            return glyphs[index];
        }
        internal int RunCount()
        {
            return glyphs.Length;
        }
        internal int HitTest(Boundf bound, float x, float y, MatrixF transform) {
            int[] counts = new int[3];
            foreach (GlyphPlacement glyph in glyphs)
            {
                if (glyph.Glyph == null) continue;
                counts[glyph.Hit(bound, x, y, transform)]++;
                x += glyph.GetAdvance();
            }
            // Returns 0 when no glyph was tested or all hits were 0, 1 when every hit was 1, and 2
            // for any other mix.
            if (counts[0] == 0 && counts[1] == 0 && counts[2] == 0) return 0;
            if (counts[1] == 0 && counts[2] == 0) return 0;
            if (counts[0] == 0 && counts[2] == 0) return 1;
            return 2;
        }
        internal GlyphLine(GlyphPlacement[] glyphs)
        {
            this.glyphs = glyphs;
        }
    }
}
