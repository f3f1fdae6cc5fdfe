/*
 * Holds the program's shared settings and paths as static fields and keeps a subset of them in a
 * file between runs. The static constructor sets defaults rooted at the startup folder.
 * SaveEssInfo writes that subset, and ReadEssInfo reads it back in the same order, then checks the
 * stored folders on disk and falls back to defaults when they are missing. Cal is the only way to
 * change the read-only state value.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Runtime.CompilerServices;
using Publics;
using EStream = Grand.FStream;
using System.Text.RegularExpressions;
namespace Publics
{
    public class EssInfo
    {
        /// <summary>
        /// Runs once before the first member access, so every path starts under
        /// Application.StartupPath until ReadEssInfo replaces it. dqszPath begins equal to
        /// confPath, and Service and header are created here and shared for the whole run.
        /// </summary>
        static EssInfo()
        {
            ProgramText = "";
            DataPath = Application.StartupPath + @"\Doc\StandardSheet\砌体结构";
            StatusText = "";
            DisplayText = "";
            num = 0;
            ShellEntries = null;
            EmptyText = "";
            requir = "";
            ErrorText = "";
            IsFlagged = false;
            ExeVersion = "";
            UpdateVersion = "";
            minVer = "";
            equal = "";
            Level = 0;
            Amount = 0;
            Score = 0.0;
            time = 0;
            inform = "";
            upInfo = "";
            Reason = "";
            FullText = "";
            open_path = "";
            userPath = Application.StartupPath;
            InForm = "";
            maxTime = 0;
            gjbPath = Application.StartupPath + @"\Doc\Building\";
            szPath = Application.StartupPath + @"\Doc\StandardSheet\";
            confPath = Application.StartupPath + @"\Doc\config\";
            dqszPath = confPath;
            sh = "";
            versionGD = "1";
            stateValue = 0;
            DomainName = "";
            ScaleRatio = 1;
            Service = new EJService();
            header = new EHeader();

        }
        /// <summary>
        /// Has no setter, so other code can change it only through Cal.
        /// </summary>
        public static int state
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return stateValue;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Cal(string zt)
        {
            // Null, or text that fails the pattern, leaves the state as it was. "12" and "-3"
            // pass; an empty string or ".5" also passes, but int.TryParse then rejects it and
            // nothing changes.
            if (zt == null || !Regex.IsMatch(zt, "(^[-1-9]+[0-9]*$|^)(\\.[0-9]{1,4}$|$)"))
            {
                return;
            }
            int value;
            if (int.TryParse(zt, out value))
            {
                stateValue = value;
            }
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void SaveEssInfo(string path)
        {
            // The write order here is the file format: ReadEssInfo reads the same fields in the
            // same order and types. Both methods must change together, or every later field is
            // read from the wrong bytes.
            EStream stream = new EStream();
            // A leading byte of 1 that ReadEssInfo reads and discards.
            stream.WriteByte(1);
            stream.WriteBool(IsFlagged);
            // Saved so a later ReadEssInfo can decide whether to move userPath and the folders
            // built from it.
            stream.WriteText2(userPath);
            stream.WriteText2(DataPath);
            stream.WriteText2(open_path);
            stream.WriteFloat(time);
            stream.WriteDouble(update);
            stream.WriteDouble(recordDate);
            stream.WriteDouble(testDate);
            stream.WriteText2(Reason);
            stream.WriteText2(FullText);
            stream.WriteText2(inform);
            stream.WriteInt32(Level);
            stream.WriteInt32(Amount);
            stream.WriteDouble(Score);
            stream.SaveFile(path);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ReadEssInfo(string path)
        {
            try
            {
                // With no file, every field keeps its static-constructor default.
                if (!File.Exists(path))
                {
                    return;
                }
                EStream stream = EStream.OpenFile(path);
                stream.ReadByte();
                IsFlagged = stream.ReadBool();
                // Kept in a local and copied to userPath only after its config subfolder is found,
                // so a stale folder never replaces the startup folder.
                string savedUserPath = stream.ReadText2();
                DataPath = stream.ReadText2();
                open_path = stream.ReadText2();
                time = stream.ReadFloat();
                update = stream.ReadDouble();
                recordDate = stream.ReadDouble();
                testDate = stream.ReadDouble();
                Reason = stream.ReadText2();
                FullText = stream.ReadText2();
                inform = stream.ReadText2();
                Level = stream.ReadInt32();
                Amount = stream.ReadInt32();
                Score = stream.ReadDouble();

                if (IsFlagged)
                {
                    // When the flag is set and the folder exists, the Doc paths are rebuilt under
                    // it. szPath and confPath move only when their own subfolders also exist, and
                    // the method returns here without checking DataPath.
                    if (Directory.Exists(savedUserPath + @"\config"))
                    {
                        userPath = savedUserPath;
                        gjbPath = userPath + @"\Doc\Building\";
                        if (Directory.Exists(userPath + @"\Doc\StandardSheet\砌体结构\建筑"))
                        {
                            szPath = userPath + @"\Doc\StandardSheet\";
                        }
                        if (Directory.Exists(userPath + @"\Doc\StandardSheet\砌体结构"))
                        {
                            confPath = userPath + @"\Doc\config\";
                            dqszPath = confPath;
                        }
                        return;
                    }
                    // The saved folder is gone, so the flag is cleared and the DataPath check
                    // below runs.
                    IsFlagged = false;
                }

                // For example, "C:\A\<fixed folder>\B\C" splits into 5 parts. parts[2] must equal
                // the fixed folder name, and "B" (parts[3]) then picks the subfolder under szPath.
                // With 3 or fewer parts, the default path is used.
                string[] parts = DataPath.Split(new char[] { '\\' });
                bool useDefault;
                if (parts.Length <= 3)
                {
                    useDefault = true;
                }
                else
                {
                    useDefault = !(parts[parts.Length - 3] == "房屋建筑");
                }
                if (useDefault)
                {
                    DataPath = Application.StartupPath + @"\Doc\StandardSheet\砌体结构";
                    return;
                }
                // Uses szPath, which the flagged branch above may have changed. If the rebuilt
                // folder is absent, the default is used.
                if (Directory.Exists(szPath + parts[parts.Length - 2] + @"\中国建筑标准设计研究院\砌体结构设计"))
                {
                    DataPath = szPath + parts[parts.Length - 2] + @"\中国建筑标准设计研究院\砌体结构设计";
                }
                else
                {
                    DataPath = Application.StartupPath + @"\Doc\StandardSheet\砌体结构";
                }
            }
            catch (System.Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, "错误", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
            }
        }
        public static int num;
        public static string DisplayText;
        public static string StatusText;
        public static string ProgramText;
        public static string upInfo;
        public static string UpdateVersion;
        public static string minVer;
        public static string DomainName;
        public static string[] ShellEntries;
        public static string requir;
        public static string ExeVersion;
        public static string equal;
        public static string InForm;
        public static string ErrorText;
        public static string EmptyText;
        /// <summary>
        /// Starts at 1 and is not written by SaveEssInfo.
        /// </summary>
        public static float ScaleRatio;
        private static int stateValue;
        public static EJService Service;
        public static EHeader header;
        public static string gjbPath;
        public static string szPath;
        public static string confPath;
        /// <summary>The folder of the current table settings (tableSetup.xml).</summary>
        public static string dqszPath;
        /// <summary>This machine's code for the licence service; filled by Methods.getInof.</summary>
        public static string sh;
        /// <summary>The version written into saved work orders (E_Table.V).</summary>
        public static string versionGD;
        /// <summary>
        /// When true, userPath and the Doc paths are taken from the saved file, provided its folder
        /// still exists.
        /// </summary>
        public static bool IsFlagged;
        public static string userPath;
        public static string DataPath;
        public static string open_path;
        public static float time;
        public static double update;
        public static double recordDate;
        public static double testDate;
        public static string Reason;
        public static string FullText;
        public static string inform;
        public static int Level;
        public static int Amount;
        public static double Score;
        public static float maxTime;
    }
}
