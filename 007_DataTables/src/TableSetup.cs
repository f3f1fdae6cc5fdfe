using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Web.Script.Serialization;
using System.Xml;

namespace DataTables
{
    /// <summary>
    /// The rebar list and print settings that TableSetupForm edits, saved as one XML element per
    /// field. The per-diameter tables (Has_*) are rebuilt from Llzl by gangjinzhongliang.
    /// </summary>
    public static class TableSetup
    {
        public static bool Kqyybb, Xszgs, Xsxh, Xszl, Xsjtbh, Myybt, Dyfm, Dygmz, Dycd, Dyzl, Dysj, SfA4, Sfhx, Spjz,
            Fzblgg, Fzblgs, Blfmbz, Hbxtfd, Xhmcybz, Dysjcsj, Gjfhzh, Crjgbjl, Arqjwjj, Ykhfghz, Lpxsfgzf, Lpxszl,
            Hzllbblbz, Tjbl2xs, Tjstsl, Tjtthst, Szsdklbgb, Sclbdgbwz, Xlcdcycts, Dcjttp, Dcztp, Dcxlsx,
            bool_save, bool_checked, Up_szgl;
        public static string Kzdj, Tqd, Mgcs, Lb_cddw, Lb_yj, Lb_bt, Gujin, Yanshenlv, Jtxs, GjfhzhStr, Dyhfgx,
            Lb_lpyj, Lb_lpys, Lb_lpbj, Ewmnr, Llzl, ExcelPath, Lb_xmmc, C_ID, PID_TID, linshi, Number_00, Number_0000;
        public static int Lb_cddwxs, Lb_jtcdqz, Lb_xlcdqz, Lb_xlcdqztz, Lb_ymsbj, Lb_ymxbj, Lb_ymzbj, Lb_ymybj,
            Dgjzxzj, Dgjzdcd, Dgjzxcd, Dgjzdgs, Xgjzdgs, Xczdzj, Lb_hg;
        public static float Djxs, Yslxs1, Yslxs2, Yslxs3, Yslxs4;
        public static string[] GjfhzhS;
        /// <summary>Per diameter (key "6", "8", ...): unit weight kg/m and the other columns of the table.</summary>
        public static Hashtable Has_gjzl, Has_gkcd, Has_lgwg, Has_bjwg, Has_jsdkj, Has_gjsh, Has_yccd;

        static TableSetup()
        {
            SetValue();
        }

        /// <summary>Puts every setting back to its default.</summary>
        public static void SetValue()
        {
            foreach (FieldInfo f in typeof(TableSetup).GetFields(BindingFlags.Public | BindingFlags.Static))
                if (f.FieldType == typeof(bool)) f.SetValue(null, false);
            Xszgs = Xsxh = Xszl = Dyfm = Dyzl = Dysj = SfA4 = true;
            Kzdj = "HRB400"; Tqd = "C30"; Mgcs = "35d"; Lb_cddw = "mm"; Lb_yj = "施工单位_钢筋加工厂"; Lb_bt = "钢筋配料单";
            Gujin = ""; Yanshenlv = ""; Jtxs = "150;200;250;300"; GjfhzhStr = ""; Dyhfgx = "";
            Lb_lpyj = ""; Lb_lpys = "系统样式"; Lb_lpbj = "不分页"; Ewmnr = ""; ExcelPath = ""; Lb_xmmc = "";
            C_ID = ""; PID_TID = ""; linshi = ""; Number_00 = "数字"; Number_0000 = "数字";
            Lb_cddwxs = 1; Lb_jtcdqz = 0; Lb_xlcdqz = 0; Lb_xlcdqztz = 0;
            Lb_ymsbj = 40; Lb_ymxbj = 40; Lb_ymzbj = 40; Lb_ymybj = 40;
            Dgjzxzj = 4; Dgjzdcd = 70; Dgjzxcd = 1500; Dgjzdgs = 3; Xgjzdgs = 1; Xczdzj = 500; Lb_hg = 45;
            Djxs = 0.5f; Yslxs1 = 0.94f; Yslxs2 = 0.96f; Yslxs3 = 0.986f; Yslxs4 = 0.942f;
            GjfhzhS = new string[] { "", "", "" };
            string[] d = { "6", "8", "10", "12", "14", "16", "18", "20", "22", "25", "28", "32" };
            string[] w = { "0.222", "0.395", "0.617", "0.888", "1.21", "1.58", "2", "2.47", "2.98", "3.85", "4.83", "6.31" };
            List<string[]> rows = new List<string[]>();
            for (int i = 0; i < d.Length; i++)
                rows.Add(new string[] { d[i], w[i], "0", "0", "0", "0", "0", "9000" });
            Llzl = new JavaScriptSerializer().Serialize(rows);
            gangjinzhongliang(rows);
        }

        /// <summary>Fills the per-diameter tables from rows [diameter, weight, 6 more columns].</summary>
        public static void gangjinzhongliang(List<string[]> rows)
        {
            Hashtable[] tables = { Has_gjzl = new Hashtable(), Has_gkcd = new Hashtable(), Has_lgwg = new Hashtable(),
                Has_bjwg = new Hashtable(), Has_jsdkj = new Hashtable(), Has_gjsh = new Hashtable(), Has_yccd = new Hashtable() };
            foreach (string[] row in rows)
            {
                if (row.Length == 0 || row[0] == "") continue;
                string key = float.Parse(row[0], CultureInfo.InvariantCulture) + "";
                for (int i = 0; i < tables.Length; i++)
                    tables[i][key] = i + 1 < row.Length ? row[i + 1] : "";
            }
        }

        public static void XmlSerialize(string path) => SettingsXml.Save(typeof(TableSetup), path);

        /// <summary>Reads the settings saved by XmlSerialize; a missing file or element leaves the value as it is.</summary>
        public static void XmlDeserialize(string path) => SettingsXml.Load(typeof(TableSetup), path);
    }

    /// <summary>
    /// A settings class's public static fields as one XML element each under an element named after
    /// the class: string arrays as JSON, hash tables not saved.
    /// </summary>
    internal static class SettingsXml
    {
        internal static void Save(Type settings, string path)
        {
            // The path may be written with backslashes (the program's folder + @"\Doc\config\...").
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path.Replace('\\', Path.DirectorySeparatorChar))));
            XmlDocument doc = new XmlDocument();
            XmlElement root = doc.CreateElement(settings.Name);
            doc.AppendChild(root);
            JavaScriptSerializer js = new JavaScriptSerializer();
            foreach (FieldInfo f in settings.GetFields(BindingFlags.Public | BindingFlags.Static))
            {
                if (f.FieldType == typeof(Hashtable)) continue;
                object v = f.GetValue(null);
                XmlElement e = doc.CreateElement(f.Name);
                e.InnerText = f.FieldType == typeof(string[]) ? js.Serialize(v) : Convert.ToString(v, CultureInfo.InvariantCulture);
                root.AppendChild(e);
            }
            doc.Save(path);
        }

        /// <summary>Reads the values saved by Save; a missing file or element leaves the value as it is.</summary>
        internal static void Load(Type settings, string path)
        {
            if (!File.Exists(path)) return;
            XmlDocument doc = new XmlDocument();
            doc.Load(path);
            JavaScriptSerializer js = new JavaScriptSerializer();
            foreach (XmlNode n in doc.DocumentElement.ChildNodes)
            {
                FieldInfo f = settings.GetField(n.Name, BindingFlags.Public | BindingFlags.Static);
                if (f == null) continue;
                f.SetValue(null, f.FieldType == typeof(string[]) ? js.Deserialize<string[]>(n.InnerText)
                    : Convert.ChangeType(n.InnerText, f.FieldType, CultureInfo.InvariantCulture));
            }
        }
    }
}
