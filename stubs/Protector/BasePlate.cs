// Stand-in for the protector's runtime that BasePlate's obfuscated files call: the numbered string
// look-ups (StringTable, EncodedStrings, StringPool, etN7ru9NaY2PIZ7XEE.ejmAsiCMZ) and the start-up
// calls (CheckProgram.StartCheck, eUc9bjVI2hakELayvm.UaQrs0pzXQ5FU). Compiled into BasePlate. It
// decodes nothing: every look-up returns the placeholder "#" and the number, and the start-up calls
// do nothing.
namespace BasePlate
{
    internal static class StringTable
    {
        internal static string Get(int id)
        {
            return "#" + id;
        }
    }

    internal static class EncodedStrings
    {
        internal static string Get(int id)
        {
            return "#" + id;
        }
    }

    internal static class StringPool
    {
        internal static string Get(int id)
        {
            return "#" + id;
        }
    }

    internal static class CheckProgram
    {
        internal static void StartCheck()
        {
        }
    }
}

namespace eTx3cVImML9DIa6P9h
{
    internal static class etN7ru9NaY2PIZ7XEE
    {
        internal static string ejmAsiCMZ(int id)
        {
            return "#" + id;
        }
    }
}

namespace eubSsbdK97gmqXthiQ
{
    internal static class eUc9bjVI2hakELayvm
    {
        internal static void UaQrs0pzXQ5FU()
        {
        }
    }
}
