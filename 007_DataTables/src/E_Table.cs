using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;

namespace DataTables
{
    /// <summary>A measurement work order (.5e file): its keys and its table.</summary>
    [Serializable]
    public class E_Table
    {
        public string Uid, Biaoming, Bianhao, Xiangtong, V;
        public DataTable Table;

        /// <summary>
        /// The work-order columns in the order the Excel import fills them (DID holds the sketch
        /// bytes), then the row properties and the label or picture text.
        /// </summary>
        public static DataTable CreateDataTable()
        {
            DataTable dt = new DataTable("E_Table") { RemotingFormat = SerializationFormat.Binary };
            foreach (string c in new[] { "Apic", "DID", "DISPLNAME", "STD", "MEASQTY", "SteelPrice", "clGCLJSL",
                "PricewithtaxB", "InstallPrice", "InstalltaxPb", "InstalltaxQb", "Aproperty", "COMMENTS" })
                dt.Columns.Add(c, c == "DID" || c == "Aproperty" ? typeof(object) : typeof(string));
            return dt;
        }

        /// <summary>Writes et to path, creating its folder; the callers pass null and "" for source and note, which are not used.</summary>
        public static void Save_E_Table(string path, object source, E_Table et, string note)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
            using (FileStream fs = File.Create(path))
                new BinaryFormatter().Serialize(fs, et);
        }
    }

    /// <summary>
    /// The flags of a work-order row: merged across the sheet, and its kind (2 section label, 3
    /// picture). A row's property bytes also carry its sketch: the sketch bytes (version byte and
    /// JSON, read by List_diagram.ExRead), then 0, the merge flag and the kind.
    /// </summary>
    public class RowProp
    {
        public bool Merge;
        public int Classify;

        /// <summary>The property bytes of a row whose sketch is the JSON text sketch ("" for none).</summary>
        public static object Write_RowProp(RowProp rp, string sketch)
        {
            return new byte[] { 42 }.Concat(System.Text.Encoding.UTF8.GetBytes(sketch ?? ""))
                .Concat(new byte[] { 0, (byte)(rp.Merge ? 1 : 0), (byte)rp.Classify }).ToArray();
        }

        /// <summary>The flags of property bytes, null for sketch bytes without them; row and idLength are the caller's context and not needed.</summary>
        public static RowProp Read_RowProp(byte[] data, int row, int idLength)
        {
            int n = data.Length;
            return n < 4 || data[n - 3] != 0 ? null : new RowProp { Merge = data[n - 2] == 1, Classify = data[n - 1] };
        }
    }

    /// <summary>A picture found in a sheet: its top-left cell and its bytes.</summary>
    public class PicturesInfo
    {
        public int MinRow, MinCol;
        public byte[] PictureData;

        public PicturesInfo(int row, int col, byte[] data)
        {
            MinRow = row;
            MinCol = col;
            PictureData = data;
        }
    }
}
