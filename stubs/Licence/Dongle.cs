// Stand-in for the vendor's dongle assembly that BasePlate embeds as Resources.Silver and reaches by
// reflection: BRATALOR.Sweet (MForm) and HSdKsd.jHsRi (EForm). There is no dongle here, so it always
// refuses: the check finds no key, the machine code and the stored record are empty, and nothing is
// rewritten.
namespace BRATALOR
{
    public class Sweet
    {
        /// <summary>Is the dongle present?</summary>
        public bool Ck850(uint k)
        {
            return false;
        }

        /// <summary>Machine code.</summary>
        public string e_x1_x_d83()
        {
            return "";
        }

        /// <summary>The record stored on the dongle.</summary>
        public string[] z_s_a_p25()
        {
            return new string[] { "", "", "", "" };
        }

        /// <summary>Rewrites the record after an online check; 0 is no change.</summary>
        public int w_1_falses(string stat, string mb, string stat_net, string jm)
        {
            return 0;
        }
    }
}

namespace HSdKsd
{
    public class jHsRi
    {
        public bool gv_sjk(uint k)
        {
            return false;
        }

        public string Psddgb()
        {
            return "";
        }

        public string[] Upt5ks5Le2()
        {
            return new string[] { "", "", "", "" };
        }

        public int DMDAs1(string stat, string mb, string stat_net, string jm)
        {
            return 0;
        }
    }
}
