/*
 * Holds application-wide settings and lookup tables as static fields shared by every caller. The
 * static constructor fills in defaults once. XmlDeserialize can then overwrite them from a file,
 * and XmlSerialize writes the current values back. donghao_xiangmu and shezhiguanlian each rebuild
 * a hashtable from a UTF-8 text file of key and value pairs split on '》'. yuancaichangdu produces
 * a JSON table of three-column rows, and SteYuanCaiChangDu parses a table of that shape into two
 * hashtables keyed by the first column. Each loader replaces its table outright, so calling one
 * again discards earlier content.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.Xml;

namespace Publics
{
    public partial class GlobalSetup
    {
        /// <summary>
        /// Builds a fixed table of eleven rows with three looked-up strings each and returns it as
        /// a JSON array of arrays, for example [["a","b","c"],...]. Column 0 is the key, and
        /// SteYuanCaiChangDu later sends column 1 to has_yccd and column 2 to has_flcd, so each row
        /// must keep exactly three entries.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string yuancaichangdu()
        {
            List<string[]> rows = new List<string[]>();
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(0), LookupStrings.ResourceStrings.pADXAEF8bD(10), LookupStrings.ResourceStrings.pADXAEF8bD(22) });
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(32), LookupStrings.ResourceStrings.pADXAEF8bD(42), LookupStrings.ResourceStrings.pADXAEF8bD(54) });
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(64), LookupStrings.ResourceStrings.pADXAEF8bD(74), LookupStrings.ResourceStrings.pADXAEF8bD(86) });
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(96), LookupStrings.ResourceStrings.pADXAEF8bD(106), LookupStrings.ResourceStrings.pADXAEF8bD(130) });
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(142), LookupStrings.ResourceStrings.pADXAEF8bD(152), LookupStrings.ResourceStrings.pADXAEF8bD(176) });
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(188), LookupStrings.ResourceStrings.pADXAEF8bD(198), LookupStrings.ResourceStrings.pADXAEF8bD(222) });
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(234), LookupStrings.ResourceStrings.pADXAEF8bD(244), LookupStrings.ResourceStrings.pADXAEF8bD(268) });
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(280), LookupStrings.ResourceStrings.pADXAEF8bD(290), LookupStrings.ResourceStrings.pADXAEF8bD(314) });
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(326), LookupStrings.ResourceStrings.pADXAEF8bD(336), LookupStrings.ResourceStrings.pADXAEF8bD(360) });
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(372), LookupStrings.ResourceStrings.pADXAEF8bD(382), LookupStrings.ResourceStrings.pADXAEF8bD(406) });
            rows.Add(new string[] { LookupStrings.ResourceStrings.pADXAEF8bD(418), LookupStrings.ResourceStrings.pADXAEF8bD(428), LookupStrings.ResourceStrings.pADXAEF8bD(452) });
            // The length limit is raised to int.MaxValue so the serializer never rejects output
            // that outgrows its default maximum.
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            serializer.MaxJsonLength = int.MaxValue;
            return serializer.Serialize(rows);
        }

        /// <summary>
        /// Rebuilds has_dh_xm from a text file under EssInfo.gjbPath, with one key and value pair
        /// per line.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void donghao_xiangmu()
        {
            // The table is replaced before the existence check, so a missing file leaves an empty
            // table rather than the previous contents.
            has_dh_xm = new Hashtable();
            string path = EssInfo.gjbPath + LookupStrings.ResourceStrings.pADXAEF8bD(464);
            if (!File.Exists(path))
            {
                return;
            }
            using (StreamReader reader = new StreamReader(path, Encoding.UTF8))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    // Blank lines are skipped without being split.
                    if (line == "")
                    {
                        continue;
                    }
                    // Only the first two pieces are kept. For example, "A》B》C" stores key "A" with
                    // value "B", and the text after the second separator is dropped.
                    string[] parts = line.Split('》');
                    // A line with no '》' splits into a single piece and is ignored.
                    if (parts.Length <= 1)
                    {
                        continue;
                    }
                    // Hashtable.Add throws on a key already present. The exception leaves this
                    // method uncaught, and has_dh_xm keeps only the lines read before the repeated
                    // key.
                    has_dh_xm.Add(parts[0], parts[1]);
                }
                reader.Close();
            }
        }

        /// <summary>
        /// Rebuilds has_szgl from a text file under EssInfo.szPath, using the same line rules as
        /// donghao_xiangmu.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void shezhiguanlian()
        {
            // The table is replaced before the file is checked, so a missing file yields an empty
            // table.
            has_szgl = new Hashtable();
            string path = EssInfo.szPath + LookupStrings.ResourceStrings.pADXAEF8bD(488);
            if (!File.Exists(path))
            {
                return;
            }
            using (StreamReader reader = new StreamReader(path, Encoding.UTF8))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    if (line == "")
                    {
                        continue;
                    }
                    // For example, "K》V" stores key "K" with value "V". A line without '》' is
                    // skipped, and anything after a second separator is dropped.
                    string[] parts = line.Split('》');
                    if (parts.Length <= 1)
                    {
                        continue;
                    }
                    // A repeated key throws out of the method and leaves the table partly filled.
                    has_szgl.Add(parts[0], parts[1]);
                }
                reader.Close();
            }
        }

        /// <summary>
        /// Parses yccd, a JSON array of string arrays shaped like the output of
        /// yuancaichangdu, into has_yccd and has_flcd, both keyed by column 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SteYuanCaiChangDu(string yccd)
        {
            try
            {
                // The raised length limit matches the one used in yuancaichangdu, so any table
                // that method can produce can also be read here.
                JavaScriptSerializer serializer = new JavaScriptSerializer();
                serializer.MaxJsonLength = int.MaxValue;
                List<string[]> rows = serializer.Deserialize<List<string[]>>(yccd);
                // Both tables are created only after deserialization succeeds, so malformed JSON
                // leaves the old tables in place.
                has_yccd = new Hashtable();
                has_flcd = new Hashtable();
                // A row with fewer than three items, or a first column seen before, throws midway.
                // The catch then runs, and the tables keep only the rows added so far.
                for (int i = 0; i < rows.Count; i++)
                {
                    has_yccd.Add(rows[i][0], rows[i][1]);
                    has_flcd.Add(rows[i][0], rows[i][2]);
                }
            }
            catch
            {
                // Any failure clears RawLength to the same empty value the static constructor
                // gives it, so the next XmlSerialize writes it as empty.
                RawLength = "";
            }
        }

        /// <summary>
        /// Writes every setting to path, one per line, as a looked-up prefix, the field's value and
        /// a looked-up suffix, between a first and a last fixed line. XmlDeserialize reads this
        /// file back by matching child element names, so line order here does not affect loading.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void XmlSerialize(string path)
        {
            List<string> lines = new List<string>();
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(526));
            // Values are joined with their default ToString. Floats therefore use the current
            // culture's decimal separator, and bools become "True" or "False", which bool.Parse
            // accepts on reading.
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(556) + StatVersion + LookupStrings.ResourceStrings.pADXAEF8bD(572));
            // ItemScale is written with the current culture, and XmlDeserialize reads it with
            // float.Parse under the current culture. A file therefore reads back correctly under
            // the same culture it was written in.
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(590) + ItemScale + LookupStrings.ResourceStrings.pADXAEF8bD(610));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(632) + PercentRatio + LookupStrings.ResourceStrings.pADXAEF8bD(654));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(678) + DataSegment + LookupStrings.ResourceStrings.pADXAEF8bD(698));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(720) + ShowGroupFrame + LookupStrings.ResourceStrings.pADXAEF8bD(740));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(762) + TipFlag + LookupStrings.ResourceStrings.pADXAEF8bD(782));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(804) + EnableTip + LookupStrings.ResourceStrings.pADXAEF8bD(824));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(846) + SystemTipEnabled + LookupStrings.ResourceStrings.pADXAEF8bD(866));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(888) + ShowBaseRatio + LookupStrings.ResourceStrings.pADXAEF8bD(908));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(930) + ShowPercent + LookupStrings.ResourceStrings.pADXAEF8bD(950));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(972) + ShowInterface + LookupStrings.ResourceStrings.pADXAEF8bD(992));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1014) + ShowTrimmed + LookupStrings.ResourceStrings.pADXAEF8bD(1034));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1056) + LevelOneMark + LookupStrings.ResourceStrings.pADXAEF8bD(1074));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1094) + LevelTwoMark + LookupStrings.ResourceStrings.pADXAEF8bD(1112));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1132) + LevelThreeMark + LookupStrings.ResourceStrings.pADXAEF8bD(1150));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1170) + LevelFourMark + LookupStrings.ResourceStrings.pADXAEF8bD(1190));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1212) + AnnotationColor + LookupStrings.ResourceStrings.pADXAEF8bD(1228));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1246) + StandardMaxHeight + LookupStrings.ResourceStrings.pADXAEF8bD(1262));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1280) + StandardMinWidth + LookupStrings.ResourceStrings.pADXAEF8bD(1296));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1314) + HorizontalClearance + LookupStrings.ResourceStrings.pADXAEF8bD(1330));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1348) + SegmentCount + LookupStrings.ResourceStrings.pADXAEF8bD(1370));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1394) + RelatedTarget + LookupStrings.ResourceStrings.pADXAEF8bD(1414));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1436) + PopupSettings + LookupStrings.ResourceStrings.pADXAEF8bD(1452));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1470) + toolStrip_location + LookupStrings.ResourceStrings.pADXAEF8bD(1514));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1560) + DivisionWidth + LookupStrings.ResourceStrings.pADXAEF8bD(1578));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1598) + MainX + LookupStrings.ResourceStrings.pADXAEF8bD(1612));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1628) + MainY + LookupStrings.ResourceStrings.pADXAEF8bD(1642));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1658) + MainWidth + LookupStrings.ResourceStrings.pADXAEF8bD(1672));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1688) + MainHeight + LookupStrings.ResourceStrings.pADXAEF8bD(1702));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1718) + SubX + LookupStrings.ResourceStrings.pADXAEF8bD(1734));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1752) + SubY + LookupStrings.ResourceStrings.pADXAEF8bD(1768));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1786) + SubWidth + LookupStrings.ResourceStrings.pADXAEF8bD(1802));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1820) + SubHeight + LookupStrings.ResourceStrings.pADXAEF8bD(1836));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1854) + jxh_lpys + LookupStrings.ResourceStrings.pADXAEF8bD(1878));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1904) + RawLength + LookupStrings.ResourceStrings.pADXAEF8bD(1928));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(1954) + LengthPrefix + LookupStrings.ResourceStrings.pADXAEF8bD(1978));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(2004) + liang_xx + LookupStrings.ResourceStrings.pADXAEF8bD(2028));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(2054) + SlabInfo + LookupStrings.ResourceStrings.pADXAEF8bD(2074));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(2096) + ColumnInfo + LookupStrings.ResourceStrings.pADXAEF8bD(2116));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(2138) + CadInfo + LookupStrings.ResourceStrings.pADXAEF8bD(2158));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(2180) + jichu_xx + LookupStrings.ResourceStrings.pADXAEF8bD(2204));
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            serializer.MaxJsonLength = int.MaxValue;
            // The two lists are stored as JSON text. On reading, ColumnNames is applied only when
            // its text is longer than 100 characters and ColumnWidths only when longer than 40. A
            // short value such as "[]" is therefore written but ignored on the next load.
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(2230) + serializer.Serialize(ColumnNames) + LookupStrings.ResourceStrings.pADXAEF8bD(2252));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(2276) + serializer.Serialize(ColumnWidths) + LookupStrings.ResourceStrings.pADXAEF8bD(2294));
            lines.Add(LookupStrings.ResourceStrings.pADXAEF8bD(2314));
            // Passing false truncates any existing file, so the file holds only this call's
            // settings.
            StreamWriter writer = new StreamWriter(path, false, Encoding.UTF8);
            foreach (string line in lines)
            {
                writer.WriteLine(line);
            }
            writer.Close();
        }

        /// <summary>
        /// Loads settings from path, if the file exists, into the static fields. A missing file
        /// changes nothing, so the static constructor's defaults stay.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void XmlDeserialize(string path)
        {
            try
            {
                JavaScriptSerializer serializer = new JavaScriptSerializer();
                serializer.MaxJsonLength = int.MaxValue;
                if (File.Exists(path))
                {
                    XmlDocument document = new XmlDocument();
                    // With no resolver, no external DTD or entity is fetched while the document
                    // loads.
                    document.XmlResolver = null;
                    document.Load(path);
                    // Only the first node matching the looked-up path is used. If none matches,
                    // the indexer yields null, the foreach throws, and the catch shows the error.
                    XmlElement root = (XmlElement)document.SelectNodes(LookupStrings.ResourceStrings.pADXAEF8bD(2346))[0];
                    // Fields are assigned as elements are visited. A parse failure, such as "abc"
                    // for an int, stops the loop: settings read before it stay applied, and later
                    // ones keep their previous values. A child whose name matches none of the
                    // branches is ignored.
                    foreach (XmlNode node in root)
                    {
                        string name = node.Name;
                        if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2372))
                        {
                            StatVersion = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2384))
                        {
                            // float.Parse uses the current culture, matching how XmlSerialize
                            // wrote the value.
                            ItemScale = float.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2400))
                        {
                            PercentRatio = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2418))
                        {
                            DataSegment = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2434))
                        {
                            // bool.Parse accepts "True" or "false" in any letter case and throws
                            // on anything else, which ends the load at this element.
                            ShowGroupFrame = bool.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2450))
                        {
                            TipFlag = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2466))
                        {
                            EnableTip = bool.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2482))
                        {
                            SystemTipEnabled = bool.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2498))
                        {
                            ShowBaseRatio = bool.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2514))
                        {
                            ShowPercent = bool.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2530))
                        {
                            ShowInterface = bool.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2546))
                        {
                            ShowTrimmed = bool.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2562))
                        {
                            LevelOneMark = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2576))
                        {
                            LevelTwoMark = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2590))
                        {
                            LevelThreeMark = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2604))
                        {
                            LevelFourMark = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2620))
                        {
                            AnnotationColor = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2632))
                        {
                            StandardMaxHeight = float.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2644))
                        {
                            StandardMinWidth = float.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2656))
                        {
                            HorizontalClearance = float.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2668))
                        {
                            // int.Parse throws on empty or non-numeric text, which stops the load
                            // here with earlier settings already applied.
                            SegmentCount = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2686))
                        {
                            RelatedTarget = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2702))
                        {
                            PopupSettings = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2714))
                        {
                            toolStrip_location = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2754))
                        {
                            DivisionWidth = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2768))
                        {
                            MainX = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2778))
                        {
                            MainY = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2788))
                        {
                            MainWidth = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2798))
                        {
                            MainHeight = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2808))
                        {
                            SubX = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2820))
                        {
                            SubY = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2832))
                        {
                            SubWidth = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2844))
                        {
                            SubHeight = int.Parse(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2856))
                        {
                            jxh_lpys = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2876))
                        {
                            RawLength = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2896))
                        {
                            LengthPrefix = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2916))
                        {
                            liang_xx = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2936))
                        {
                            SlabInfo = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2952))
                        {
                            ColumnInfo = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2968))
                        {
                            CadInfo = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(2984))
                        {
                            jichu_xx = node.InnerText;
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(3004) && node.InnerText.Length > 100)
                        {
                            ColumnNames = serializer.Deserialize<List<string>>(node.InnerText);
                        }
                        else if (name == LookupStrings.ResourceStrings.pADXAEF8bD(3022) && node.InnerText.Length > 40)
                        {
                            ColumnWidths = serializer.Deserialize<List<int>>(node.InnerText);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are shown to the user instead of being rethrown, so the caller cannot
                // tell a failed load from a successful one.
                MessageBox.Show(ex.Message, LookupStrings.ResourceStrings.pADXAEF8bD(3036), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Runs once, before the first use of any static member. It calls RunExternalInit and then
        /// InitializeDependencies before assigning any default, so both calls see the fields at
        /// their language defaults. The values set after them are the fallbacks that XmlDeserialize
        /// overwrites field by field.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        static GlobalSetup()
        {
            RunExternalInit();
            InitializeDependencies();
            LoginStatus = false;
            xitongbiaoshi = LookupStrings.ResourceStrings.pADXAEF8bD(3044);
            bool_UpSetup = false;
            StatVersion = LookupStrings.ResourceStrings.pADXAEF8bD(3054);
            // This default of 0.35 is the value XmlSerialize writes until a load or other code
            // changes it.
            ItemScale = 0.35f;
            PercentRatio = LookupStrings.ResourceStrings.pADXAEF8bD(3070);
            DataSegment = LookupStrings.ResourceStrings.pADXAEF8bD(3080);
            ShowGroupFrame = false;
            TipFlag = LookupStrings.ResourceStrings.pADXAEF8bD(3092);
            EnableTip = true;
            SystemTipEnabled = false;
            ShowBaseRatio = false;
            ShowPercent = false;
            ShowInterface = false;
            ShowTrimmed = false;
            liang_xx = LookupStrings.ResourceStrings.pADXAEF8bD(3104);
            SlabInfo = LookupStrings.ResourceStrings.pADXAEF8bD(3110);
            jichu_xx = LookupStrings.ResourceStrings.pADXAEF8bD(3116);
            ColumnInfo = LookupStrings.ResourceStrings.pADXAEF8bD(3128);
            CadInfo = LookupStrings.ResourceStrings.pADXAEF8bD(3134);
            LevelOneMark = LookupStrings.ResourceStrings.pADXAEF8bD(3146);
            LevelTwoMark = LookupStrings.ResourceStrings.pADXAEF8bD(3160);
            LevelThreeMark = LookupStrings.ResourceStrings.pADXAEF8bD(3174);
            LevelFourMark = LookupStrings.ResourceStrings.pADXAEF8bD(3188);
            AnnotationColor = LookupStrings.ResourceStrings.pADXAEF8bD(3202);
            StandardMaxHeight = 300f;
            StandardMinWidth = 0.7f;
            HorizontalClearance = 40f;
            // Defaults to zero. XmlDeserialize accepts any integer text for it, with no range
            // check in the shown code.
            SegmentCount = 0;
            RelatedTarget = 100;
            // Empty string rather than null, so XmlSerialize writes an empty value and not the
            // text of a null reference.
            PopupSettings = "";
            toolStrip_location = 1;
            DivisionWidth = 260;
            MainX = 0;
            MainY = 0;
            // Defaults of 1366 by 720, with both coordinates at 0. XmlDeserialize replaces each of
            // them independently.
            MainWidth = 1366;
            MainHeight = 720;
            SubX = 0;
            SubY = 0;
            // Defaults of 800 by 600 with coordinates at 0, stored separately from the Main
            // values.
            SubWidth = 800;
            SubHeight = 600;
            jxh_lpys = LookupStrings.ResourceStrings.pADXAEF8bD(3216);
            // Empty is also the value SteYuanCaiChangDu sets when parsing fails.
            RawLength = "";
            LengthPrefix = LookupStrings.ResourceStrings.pADXAEF8bD(3228);
            // Both lists start empty rather than null, so XmlSerialize writes "[]" for each. That
            // text is too short to be applied on the next load.
            ColumnNames = new List<string>();
            ColumnWidths = new List<int>();
        }

        /// <summary>
        /// Repeats the dependency call for each instance and then passes the new instance to
        /// y0o3n60BysocFhfxNy.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public GlobalSetup()
        {
            InitializeDependencies();
            y0o3n60BysocFhfxNy(this);
        }

        /// <summary>
        /// Called from both the static constructor and every instance constructor, so the call it
        /// forwards can run more than once per process.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void InitializeDependencies()
        {
            Bootstrap.ApplicationSetup.jtOtkAMz2r1EE();
        }

        /// <summary>
        /// Called only from the static constructor, ahead of InitializeDependencies.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void RunExternalInit()
        {
            Bootstrapper.dNsZTPOvovngIA82kg.kLjw4iIsCLsZtxc4lksN0j();
        }

        public static DataTable jiantu0;

        public static DataTable jiantu1;

        public static bool LoginStatus;

        public static string xitongbiaoshi;

        public static bool bool_UpSetup;

        public static string StatVersion;

        /// <summary>
        /// Read and written through float parsing and formatting that depend on the current
        /// culture.
        /// </summary>
        public static float ItemScale;

        public static string PercentRatio;

        public static string DataSegment;

        public static bool ShowGroupFrame;

        public static string TipFlag;

        public static bool EnableTip;

        public static bool SystemTipEnabled;

        public static bool ShowBaseRatio;

        public static bool ShowPercent;

        public static bool ShowInterface;

        public static bool ShowTrimmed;

        public static string liang_xx;

        public static string SlabInfo;

        public static string jichu_xx;

        public static string ColumnInfo;

        public static string CadInfo;

        public static string LevelOneMark;

        public static string LevelTwoMark;

        public static string LevelThreeMark;

        public static string LevelFourMark;

        public static string AnnotationColor;

        public static float StandardMaxHeight;

        public static float StandardMinWidth;

        public static float HorizontalClearance;

        public static int SegmentCount;

        public static int RelatedTarget;

        public static string PopupSettings;

        public static int toolStrip_location;

        public static int DivisionWidth;

        public static int MainX;

        public static int MainY;

        public static int MainWidth;

        public static int MainHeight;

        public static int SubX;

        public static int SubY;

        public static int SubWidth;

        public static int SubHeight;

        public static string jxh_lpys;

        /// <summary>
        /// Cleared to empty whenever SteYuanCaiChangDu fails.
        /// </summary>
        public static string RawLength;

        public static string LengthPrefix;

        /// <summary>
        /// Replaced on load only when the stored JSON text is longer than 100 characters.
        /// </summary>
        public static List<string> ColumnNames;

        /// <summary>
        /// Replaced on load only when the stored JSON text is longer than 40 characters.
        /// </summary>
        public static List<int> ColumnWidths;

        /// <summary>
        /// Not set by the static constructor. donghao_xiangmu assigns a new table keyed by the text
        /// before '》' on each line.
        /// </summary>
        public static Hashtable has_dh_xm;

        /// <summary>
        /// Not set by the static constructor. shezhiguanlian assigns a new table on each call.
        /// </summary>
        public static Hashtable has_szgl;

        /// <summary>
        /// Set by SteYuanCaiChangDu from column 1 of each row, keyed by column 0.
        /// </summary>
        public static Hashtable has_yccd;

        /// <summary>
        /// Set by SteYuanCaiChangDu from column 2 of each row, with the same keys as has_yccd.
        /// </summary>
        public static Hashtable has_flcd;

        /// <summary>
        /// The cover and label texts by name (项目名称, 材料名称, ...); null until the label style
        /// editor seeds it.
        /// </summary>
        public static Hashtable has_fmsj;
    }
}
