/*
 * Lets the user pick a DWG or DXF drawing and, when its saved version is newer than
 * DxfVersion.Dxf21, writes a copy at that version as a new DWG file. Transform drives the flow: it
 * reads the model, picks an unused output name through CName, lowers the header version, runs
 * ModifyTextType, then writes. ModifyTextType replaces shape font files whose lower-cased names
 * hash to no entry in FontsID. The dot helpers split file names for both the output name and the
 * font extension check.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using WW.Cad.IO;
using WW.Cad.Model;
using WW.Cad.Model.Tables;

namespace Snow.DWG
{
    static class DWGTransformation
    {
        /// <summary>
        /// Returns with no change when the dialog is cancelled, when the file is in use or when the
        /// drawing is already at Dxf21 or older. Only after these checks are the model's version
        /// and text styles changed in memory and written.
        /// </summary>
        internal static void Transform()
        {
            OpenFileDialog dialog = new OpenFileDialog();
            dialog.Filter = "打开文件(*.dwg, *.dxf)|*.dxf;*.dwg";
            dialog.Title = "打开";
            if (dialog.ShowDialog() != DialogResult.OK)
            {
                return;
            }
            if (Utility.FileOccupy(dialog.FileName))
            {
                MessageBox.Show("文件在其它程序中被打开！");
                return;
            }
            DxfModel model = CadReader.Read(dialog.FileName);
            if (model.Header.AcadVersion <= DxfVersion.Dxf21)
            {
                MessageBox.Show("版本已经是最低，不用转换！");
                return;
            }
            string newName = CName(dialog.FileName);
            model.Header.AcadVersion = DxfVersion.Dxf21;
            // Fonts are replaced before writing, so the written file carries the new font names.
            ModifyTextType(model);
            // The output is always DWG, even when a DXF was opened.
            DwgWriter.Write(newName, model);
            MessageBox.Show("转换完成，保存至：" + newName);
        }

        /// <summary>
        /// Tries "(转换-1)" up to "(转换-100)" when the first name is taken. For example,
        /// "D:\a\plan.dxf" with "plan(转换).dwg" already present gives "D:\a\plan(转换-1).dwg". If all
        /// 100 numbered names exist, the last one tried is returned.
        /// </summary>
        private static string CName(string n)
        {
            string baseName = BeforeLastDot(n);
            string name = baseName + "(转换).dwg";
            if (!File.Exists(name))
            {
                return name;
            }
            int number = 1;
            for (int i = 0; i < 100; i++)
            {
                name = string.Concat(new object[] { baseName, "(转换-", number, ").dwg" });
                if (!File.Exists(name))
                {
                    return name;
                }
                number++;
            }
            return name;
        }

        /// <summary>
        /// Scans backward for the last '.', so "site.dwg" gives "site". A string with no dot comes
        /// back unchanged.
        /// </summary>
        private static string BeforeLastDot(string t)
        {
            int index = t.Length - 1;
            for (; index >= 0; index--)
            {
                if (t[index] == '.')
                {
                    break;
                }
            }
            if (index < 0)
            {
                return t;
            }
            return t.Substring(0, index);
        }

        /// <summary>
        /// "romans.SHX" gives "SHX". Both "name." and a name with no dot give an empty string.
        /// </summary>
        private static string AfterLastDot(string t)
        {
            int index = t.Length - 1;
            for (; index >= 0; index--)
            {
                if (t[index] == '.')
                {
                    break;
                }
            }
            if (index < 0)
            {
                return "";
            }
            index++;
            return t.Substring(index, t.Length - index);
        }

        /// <summary>
        /// Only names with no extension or an shx extension are checked. Empty names and other
        /// extensions are left alone. An unknown main font becomes "tssdeng.shx" and an unknown big
        /// font becomes "gbcbig.shx".
        /// </summary>
        private static void ModifyTextType(DxfModel mod)
        {
            string fontName, fontExtension;
            int fontHash;
            string bigFontName, bigFontExtension;
            int bigFontHash;
            foreach (DxfTextStyle style in mod.TextStyles)
            {
                fontName = style.FontFilename;
                if (fontName != "")
                {
                    fontExtension = AfterLastDot(fontName).ToLower();
                    if (fontExtension == "" || fontExtension == "shx")
                    {
                        if (fontExtension == "")
                        {
                            // The extension is added only to the local copy used for hashing, so a
                            // known font keeps its stored name without it.
                            fontName += ".shx";
                        }
                        // ToLower makes the match case-insensitive, so "Txt.SHX" and "txt.shx"
                        // hash alike.
                        fontHash = fontName.ToLower().GetHashCode();
                        if (!FontsID.Contains(fontHash))
                        {
                            style.FontFilename = "tssdeng.shx";
                        }
                    }
                }
                bigFontName = style.BigFontFilename;
                if (bigFontName != "")
                {
                    bigFontExtension = AfterLastDot(bigFontName).ToLower();
                    if (bigFontExtension == "" || bigFontExtension == "shx")
                    {
                        if (bigFontExtension == "")
                        {
                            bigFontName += ".shx";
                        }
                        bigFontHash = bigFontName.ToLower().GetHashCode();
                        if (!FontsID.Contains(bigFontHash))
                        {
                            style.BigFontFilename = "gbcbig.shx";
                        }
                    }
                }
            }
        }

        /// <summary>
        /// These are the hash values ModifyTextType looks up; a name whose hash appears here is
        /// kept.
        /// </summary>
        private static int[] FontsID    =      
        { 545446035, -1300532325, -397045106, 1333766988, 2001641648, -439061210, 1958002140, 115277477, -949552830, 1577357473,
          306515887, 1984454816, 995073414, 1602195650, 1385066386, 844439536, -251696811, 60358669, 1579532142, -259596523,
          1004611446, 1697127521, 430732168, 1061268949, 1415688412, 2062206511, -479918437, 247755677, 1495376089, 1673695556,
          551302094, -1445175896, 1742057809, 1774563665, 350122037, 1092328201, 1612634434, -139863742, 1944377666, 2015667733,
          1876915419, 930823610, 916078010, 1876915047, 930823270, 916077670, -523863475, 784122261, 2033865132, -500411671,
          208894034, 1777020511, 1852983296, 1855014912, 1820477440, 1822509056, 2112710389, 1501264549, 2087330499, 737774335,
          -1066413677, 755468493, -1191248452, -974528177, -701280374, 90620851, 1571578817, -1580866242, 2084691131, 545446035,
          -2122400945, 380120959, -1075696421, -633707386, 799564934 };
    }
}
