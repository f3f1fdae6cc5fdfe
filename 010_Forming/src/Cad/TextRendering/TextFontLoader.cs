/*
 * Loads a primary and a big SHX font at construction and turns a string into lines of glyph
 * placements, one placement per character. Each character takes its shape from the primary font,
 * then from the big font; if neither has it, the character gets a null placement that still keeps
 * its index. Every line ends with a null placement marking the line break or the end of text.
 */
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;

namespace Cad.TextRendering
{
    internal class TextFontLoader
    {
        internal static TextFontLoader Instance;
        string primaryFontName;
        string bigFontName;
        Fonts.ShxFont primaryFont;
        Fonts.ShxFont bigFont;

        internal TextFontLoader()
        {
            primaryFontName = "Tssdeng.shx";
            bigFontName = "gbcbig.shx";

            primaryFont = null;
            bigFont = null;
            string pathApplication = Application.StartupPath + "\\";
            string fontsFolder = pathApplication + "\\Fonts";
            // Fonts in the Fonts subfolder are used first; each font not found there is loaded
            // from the startup folder instead.
            if (Directory.Exists(fontsFolder))
            {
                string primaryPath = fontsFolder + "\\" + primaryFontName;
                string bigPath = fontsFolder + "\\" + bigFontName;
                if (File.Exists(primaryPath)) primaryFont = new Fonts.ShxFont(primaryPath);
                if (File.Exists(bigPath)) bigFont = new Fonts.ShxFont(bigPath);
            }
            if (primaryFont == null) primaryFont = new Fonts.ShxFont(pathApplication + primaryFontName);
            if (bigFont == null) bigFont = new Fonts.ShxFont(pathApplication + bigFontName);
        }
        ShapeFont.Shape GetShape(char ch)
        {
            ShapeFont.Shape shape = default(ShapeFont.Shape);


            if (ch == '\r' || ch == '\n') return null;
            if (primaryFont != null)
            {
                shape = primaryFont.GetShape(ch);
                if (shape != null) return shape;
            }
            if (bigFont != null)
            {
                ShapeFont.Shape bigShape = bigFont.GetShape(ch);
                if (bigShape != null) return bigShape;
            }
            return null;
        }

        internal Cad.TextRendering.Lines.GlyphLine[] BuildLines(string text, float height)
        {
            if (text == null || text.Length == 0) return null;
            // Each scale maps a font's own height to the requested height; for example, height 2.5
            // with a font height of 10 gives 0.25.
            float[] scales = new float[2] { height / (float)primaryFont.GetHeight(), height / (float)bigFont.GetHeight() };

            List<Cad.TextRendering.Lines.GlyphLine> lines = new List<Cad.TextRendering.Lines.GlyphLine>();
            List<Cad.TextRendering.Glyphs.GlyphPlacement> glyphs = new List<Cad.TextRendering.Glyphs.GlyphPlacement>();

            for (int j = 0; j < text.Length; j++)
            {
                // Carriage returns produce no placement, so no entry carries their index.
                if (text[j] == '\r') continue;
                if (text[j] == '\n')
                {
                    // A line feed ends the current line with a null placement at its own index;
                    // "AB", line feed, "C" gives one line with indices 0, 1, 2 and another with 3,
                    // 4.
                    glyphs.Add(new Cad.TextRendering.Glyphs.GlyphPlacement(null, 0, j));
                    lines.Add(new Cad.TextRendering.Lines.GlyphLine(glyphs.ToArray())); glyphs = new List<Cad.TextRendering.Glyphs.GlyphPlacement>();
                    continue;
                }

                ShapeFont.Shape shape = GetShape(text[j]);
                if (shape == null)
                {
                    glyphs.Add(new Cad.TextRendering.Glyphs.GlyphPlacement(null, 0, j));
                }
                else
                {
                    // The scale is chosen by comparing the shape's width with the primary font's
                    // height, not by which font supplied the shape.
                    glyphs.Add(new Cad.TextRendering.Glyphs.GlyphPlacement(shape, shape.GetWidth() == primaryFont.GetHeight() ? scales[0] : scales[1], j));
                }
            }

            glyphs.Add(new Cad.TextRendering.Glyphs.GlyphPlacement(null, 0, text.Length));
            lines.Add(new Cad.TextRendering.Lines.GlyphLine(glyphs.ToArray()));

            return lines.ToArray();
        }
    }
}
