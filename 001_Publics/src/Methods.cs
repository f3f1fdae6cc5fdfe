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

        /// <summary>Splits a "a》b》c" value into its parts.</summary>
        public static string[] lbszxr(string s)
        {
            return s.Split('》');
        }

        /// <summary>
        /// The column types of the numbering tables (Acad.5): the type tokens 0x01000003 (text),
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
