using System;
using System.Net.NetworkInformation;

namespace Publics
{
    /// <summary>
    /// Base of Acad and the home of the statics the schedule library shares.
    /// </summary>
    public partial class Methods
    {
        /// <summary>Whether a network connection is up.</summary>
        public static bool IsConnected()
        {
            return NetworkInterface.GetIsNetworkAvailable();
        }

        /// <summary>
        /// Splits a "unit》sketch rounding》cut rounding》..." value into its parts; the two rounding
        /// entries ("50", "5整", "无") are given as their leading number, "0" when they have none.
        /// </summary>
        public static string[] lbszxr(string s)
        {
            string[] parts = s.Split('》');
            for (int i = 1; i < parts.Length && i < 3; i++)
            {
                System.Text.RegularExpressions.Match m = System.Text.RegularExpressions.Regex.Match(parts[i], @"^\d+");
                parts[i] = m.Success ? m.Value : "0";
            }
            return parts;
        }

        /// <summary>
        /// The anchorage parameter for a steel grade (kzdj, e.g. "HRB400") in a concrete class
        /// (tqd, e.g. "C30" or "30"): the basic anchorage length as a multiple of the bar diameter,
        /// "35d"; "" when either is unknown.
        /// </summary>
        public static string huoqumaogucanshu(string kzdj, string tqd)
        {
            int[] classes = { 20, 25, 30, 35, 40, 45, 50, 55, 60 };
            int[] ratios;
            if (kzdj == "HPB300") ratios = new[] { 39, 34, 30, 28, 25, 24, 23, 22, 21 };
            else if (kzdj == "HRB335") ratios = new[] { 38, 33, 29, 27, 25, 23, 22, 21, 21 };
            else if (kzdj == "HRB400") ratios = new[] { 0, 40, 35, 32, 29, 28, 27, 26, 25 };
            else return "";
            int c;
            if (!int.TryParse((tqd ?? "").TrimStart('C', 'c'), out c)) return "";
            int i = Array.IndexOf(classes, Math.Min(c, 60));
            return i < 0 || ratios[i] == 0 ? "" : ratios[i] + "d";
        }

        /// <summary>
        /// The column types of the numbering tables (Acad.LengthsAndBeamNumbers): the type tokens 0x01000003 (text),
        /// 0x01000070 (number) and 0x0100000A (count) as BuildEntityTable reads its columns back.
        /// </summary>
        protected static RuntimeTypeHandle lxreZNALvRicoMMOVhm(int token)
        {
            switch (token)
            {
                case 0x01000003: return typeof(string).TypeHandle;
                case 0x01000070: return typeof(double).TypeHandle;
                case 0x0100000A: return typeof(int).TypeHandle;
                default: throw new ArgumentOutOfRangeException(nameof(token));
            }
        }
    }
}
