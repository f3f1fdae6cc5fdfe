using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace Rain
{
    /// <summary>
    /// The text style all drawing uses: the main shape font, then the big font for characters the
    /// main one lacks. Fonts are looked for in the program's Fonts folder, then beside it (and
    /// beside this library). A character neither font has is a blank one text height wide; line
    /// ends are blanks of no width, with CharIndex '\n' (or '\r').
    /// </summary>
    internal class TextStyle
    {
        static readonly Lazy<TextStyle> defaultStyle = new Lazy<TextStyle>(() => new TextStyle("Tssdeng.shx", "gbcbig.shx"));

        internal static TextStyle Default
        {
            get { return defaultStyle.Value; }
        }

        readonly ShxFile font, bigFont;
        readonly ShxFile blanks = new ShxFile();

        internal TextStyle(string fontName, string bigFontName)
        {
            font = Find(fontName);
            bigFont = Find(bigFontName);
            blanks.SetAbove(1);
        }

        static ShxFile Find(string name)
        {
            var dirs = new[] { Application.StartupPath, Path.GetDirectoryName(typeof(TextStyle).Assembly.Location) };
            foreach (var dir in dirs)
                foreach (var path in new[] { Path.Combine(dir, "Fonts", name), Path.Combine(dir, name) })
                    if (File.Exists(path))
                        return ShxFile.Load(path);
            return null;
        }

        internal ShxShape GetShape(char c)
        {
            var s = font?.GetShape(c) ?? bigFont?.GetShape(c);
            if (s != null) return s;
            lock (blanks)
            {
                s = blanks.GetShape(c);
                if (s == null)
                {
                    // A line end does not move the pen; any other blank moves it one height on.
                    var data = c == '\n' || c == '\r' ? new byte[] { 0 } : new byte[] { 2, 8, 1, 0, 0 };
                    s = new ShxShape(blanks, c, c, "", data);
                    blanks.AddShape(s);
                }
                return s;
            }
        }
    }
}
