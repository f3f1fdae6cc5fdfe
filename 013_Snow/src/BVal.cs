/*
 * Stores settings as text in sections of key=value pairs, with values converted only when they are
 * read. OptionFile parses the file once in its constructor into nested dictionaries. The indexer
 * reads and writes through BVal, and Save rewrites the whole file from those dictionaries. Numbers
 * are written and parsed with the invariant culture, so the file reads the same on any locale.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace Snow
{
    /// <summary>
    /// One setting value, kept as text and converted on the way out; an empty value reads as 0,
    /// "" or an empty colour. Colours are written "R,G,B" (or "A,R,G,B").
    /// </summary>
    public struct BVal
    {
        private readonly string text;

        public BVal(string text) { this.text = text; }

        public override string ToString() => text ?? "";

        static double Number(BVal v)
        {
            double d;
            // Unparsable text falls back to 0: "1.5" reads as 1.5, while "1,5" and "" both read as
            // 0.
            return double.TryParse(v.ToString().Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : 0;
        }

        public static implicit operator BVal(int v) => new BVal(v.ToString(CultureInfo.InvariantCulture));
        public static implicit operator BVal(uint v) => new BVal(v.ToString(CultureInfo.InvariantCulture));
        /// <summary>
        /// "R" round-trip formatting lets the stored text parse back to the same double.
        /// </summary>
        public static implicit operator BVal(double v) => new BVal(v.ToString("R", CultureInfo.InvariantCulture));
        public static implicit operator BVal(string v) => new BVal(v);
        /// <summary>
        /// An opaque colour drops its alpha: (255,10,20,30) is written "10,20,30", while alpha 128
        /// gives "128,10,20,30".
        /// </summary>
        public static implicit operator BVal(Color c) => new BVal(c.A == 255 ? c.R + "," + c.G + "," + c.B : c.A + "," + c.R + "," + c.G + "," + c.B);

        /// <summary>
        /// Math.Round rounds halves to even by default: "2.5" gives 2 and "3.5" gives 4.
        /// </summary>
        public static explicit operator int(BVal v) => (int)Math.Round(Number(v));
        /// <summary>
        /// Negative values clamp to 0, so "-3" gives 0u.
        /// </summary>
        public static explicit operator uint(BVal v) => (uint)Math.Max(0, Math.Round(Number(v)));
        public static explicit operator double(BVal v) => Number(v);
        public static explicit operator string(BVal v) => v.ToString();

        public static explicit operator Color(BVal v)
        {
            // Each part that fails to parse becomes 0 and each is clamped to 0..255: "300,-5,x"
            // gives 255,0,0. An empty value splits into one part and ends as Color.Empty.
            var p = v.ToString().Split(',').Select(s => { int i; int.TryParse(s.Trim(), out i); return Math.Max(0, Math.Min(255, i)); }).ToArray();
            if (p.Length == 3) return Color.FromArgb(p[0], p[1], p[2]);
            if (p.Length == 4) return Color.FromArgb(p[0], p[1], p[2], p[3]);
            return Color.Empty;
        }
    }

    /// <summary>
    /// The program's settings, "[section]" and "key=value" lines in Option.ini beside the program,
    /// read on first use and written back by Save.
    /// </summary>
    public class OptionFile
    {
        private readonly string path;
        private readonly Dictionary<string, Dictionary<string, string>> sections = new Dictionary<string, Dictionary<string, string>>();

        public OptionFile(string path)
        {
            this.path = path;
            // With no file the store starts empty, and Save later creates the file.
            if (!File.Exists(path)) return;
            Dictionary<string, string> current = null;
            foreach (var raw in File.ReadAllLines(path, Encoding.UTF8))
            {
                var line = raw.Trim();
                // Lines before the first header are ignored because current is null. A key splits
                // at the first '=', so "a=b=c" stores "b=c", a later duplicate key overwrites an
                // earlier one, and a repeated header merges into the same section.
                if (line.StartsWith("[") && line.EndsWith("]"))
                    current = Section(line.Substring(1, line.Length - 2));
                else if (current != null && line.Contains("="))
                    current[line.Substring(0, line.IndexOf('=')).Trim()] = line.Substring(line.IndexOf('=') + 1).Trim();
            }
        }

        private Dictionary<string, string> Section(string name)
        {
            Dictionary<string, string> s;
            if (!sections.TryGetValue(name, out s))
                sections[name] = s = new Dictionary<string, string>();
            return s;
        }

        public BVal this[string section, string key]
        {
            get
            {
                Dictionary<string, string> s;
                string v;
                // A null section or key is looked up as "", and anything missing gives an empty
                // BVal.
                return sections.TryGetValue(section ?? "", out s) && s.TryGetValue(key ?? "", out v) ? new BVal(v) : new BVal("");
            }
            // Setting a value creates its section if it does not exist yet.
            set { Section(section ?? "")[key ?? ""] = value.ToString(); }
        }

        public void Save()
        {
            var sb = new StringBuilder();
            // Only parsed sections and pairs are written back, so comments and other lines of the
            // original file are lost on Save.
            foreach (var s in sections)
            {
                sb.Append('[').Append(s.Key).Append("]\r\n");
                foreach (var kv in s.Value)
                    sb.Append(kv.Key).Append('=').Append(kv.Value).Append("\r\n");
            }
            // Writes UTF-8 without a byte-order mark and with CRLF line endings.
            File.WriteAllText(path, sb.ToString(), new UTF8Encoding(false));
        }
    }
}
