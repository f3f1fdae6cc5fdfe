// Stand-in for the protector's runtime that Publics' obfuscated files call: the numbered string
// look-ups (LookupStrings.ResourceStrings.pADXAEF8bD / GetString), its flag look-ups (GetFlag,
// d6GXZSc5YI) and the start-up calls (Bootstrap, Bootstrapper), plus the DLL.Exam prompt settings
// the files read, whose texts are not in the repository. Compiled into Publics. It decodes nothing:
// every string is the placeholder "#" and the number (or name), every flag is false, and the
// start-up calls do nothing.
namespace LookupStrings
{
    internal static class ResourceStrings
    {
        internal static string pADXAEF8bD(int id) => "#" + id;
        internal static string GetString(int id) => "#" + id;
        internal static bool GetFlag(int id) => false;
        internal static bool d6GXZSc5YI(int id) => false;
    }
}

namespace Bootstrap
{
    internal static class ApplicationSetup
    {
        internal static void jtOtkAMz2r1EE() { }
    }
}

namespace Bootstrapper
{
    internal static class dNsZTPOvovngIA82kg
    {
        internal static void kLjw4iIsCLsZtxc4lksN0j() { }
    }
}

namespace DLL.Exam.Properties
{
    internal static class homeCustomization
    {
        internal static string TZJDDWSSB => "#TZJDDWSSB";
        internal static string QJXZYXZFXST => "#QJXZYXZFXST";
        internal static string WZhPJGSBZQ => "#WZhPJGSBZQ";
        internal static string WZhPJGS => "#WZhPJGS";
        internal static string NQWZ => "#NQWZ";
        internal static string JDQXDYDDJ => "#JDQXDYDDJ";
        internal static string QXDYDDJ => "#QXDYDDJ";
    }
}

namespace Publics
{
    public partial class GlobalSetup
    {
        /// <summary>The protector's per-instance start-up call: does nothing.</summary>
        internal static void y0o3n60BysocFhfxNy(GlobalSetup setup) { }
    }

    public partial class Methods
    {
        /// <summary>The protector's start-up calls that Acad's constructors make: they do nothing.</summary>
        protected static void InvokeSharedRoutine() { }
        protected static void InvokeSecondaryRoutine() { }
    }
}
