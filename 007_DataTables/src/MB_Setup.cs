using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Xml;

namespace DataTables
{
    /// <summary>
    /// The print settings of the template sheets (title, signature line, margins, flags) that the
    /// template program's SetupForm edits, saved as one XML element per setting; the sibling of
    /// TableSetup. An instance only remembers which sheet is open.
    /// </summary>
    public class MB_Setup
    {
        public static string Lb_yj = "施工单位", Lb_bt = "模板工程量表";
        public static bool Spjz, Hxdy, Xstysj = true, Dysj = true, Myybt, Hbxtbh, bool_checked;
        public static int Lb_ymsbj = 40, Lb_ymxbj = 40, Lb_ymzbj = 40, Lb_ymybj = 40, PWidth;

        /// <summary>The open sheet's path below the data folder, without its extension.</summary>
        public string Open_path = "";

        public static void XmlSerialize(string path) => SettingsXml.Save(typeof(MB_Setup), path);

        /// <summary>Reads the settings saved by XmlSerialize; a missing file or element leaves the value as it is.</summary>
        public static void XmlDeserialize(string path) => SettingsXml.Load(typeof(MB_Setup), path);
    }
}
