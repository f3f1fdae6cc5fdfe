using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using System.Windows.Forms;

namespace DataTables
{
    /// <summary>Conversions and file helpers the tables, the Excel code and the printing share.</summary>
    public static class DataGridViewHelper
    {
        /// <summary>The number a text starts with ("0.5（推荐0.5）" gives 0.5); 0 when it has none.</summary>
        public static float TextToNum(string s)
        {
            Match m = Regex.Match(s ?? "", @"^\s*-?\d+(\.\d+)?");
            return m.Success ? float.Parse(m.Value, System.Globalization.CultureInfo.InvariantCulture) : 0;
        }

        public static int TextToInt(string s)
        {
            return (int)TextToNum(s);
        }

        /// <summary>The whole number a text holds, 0 when it is not one.</summary>
        public static int IsNumeric(string s)
        {
            int n;
            return int.TryParse(s, out n) ? n : 0;
        }

        /// <summary>Part i of s split at sep, "" when there is no such part.</summary>
        public static string TextSplit(string s, string sep, int i)
        {
            string[] parts = (s ?? "").Split(new string[] { sep }, StringSplitOptions.None);
            return i < parts.Length ? parts[i] : "";
        }

        /// <summary>The grid's rows (the new-row line left out) as a JSON array of string arrays.</summary>
        public static string DataGridViewToJson(DataGridView dgv)
        {
            List<string[]> rows = new List<string[]>();
            foreach (DataGridViewRow r in dgv.Rows)
            {
                if (r.IsNewRow) continue;
                string[] cells = new string[dgv.ColumnCount];
                for (int c = 0; c < cells.Length; c++)
                    cells[c] = r.Cells[c].Value + "";
                rows.Add(cells);
            }
            return new JavaScriptSerializer().Serialize(rows);
        }

        /// <summary>Adds the files matching pattern in dir and its subfolders to list.</summary>
        public static void FindFiles(string dir, string pattern, List<string> list)
        {
            if (Directory.Exists(dir))
                list.AddRange(Directory.GetFiles(dir, pattern, SearchOption.AllDirectories));
        }

        /// <summary>Unpacks "dgv_Bitmap=" + Base64 of GZip-compressed UTF-8 text.</summary>
        public static string GZipDecompressString(string s)
        {
            byte[] data = Convert.FromBase64String(s.Substring(s.IndexOf('=') + 1));
            using (GZipStream gz = new GZipStream(new MemoryStream(data), CompressionMode.Decompress))
            using (StreamReader r = new StreamReader(gz, Encoding.UTF8))
                return r.ReadToEnd();
        }

        public static Bitmap Base64ToBitmap(string s)
        {
            return new Bitmap(new MemoryStream(Convert.FromBase64String(s)));
        }

        public static string BitmapToBase64(Bitmap bmp)
        {
            MemoryStream ms = new MemoryStream();
            bmp.Save(ms, ImageFormat.Png);
            return Convert.ToBase64String(ms.ToArray());
        }

        /// <summary>Asks for a file to open; "" when the user cancels.</summary>
        public static string Open(string dir, string filter, string title)
        {
            using (OpenFileDialog d = new OpenFileDialog { InitialDirectory = dir, Filter = filter, Title = title })
                return d.ShowDialog() == DialogResult.OK ? d.FileName : "";
        }
    }
}
