// Stand-in for the protector runtime's hidden-string table (ProtectedResources.DecodeString),
// which the code calls with a number in place of each hidden member name. It decodes nothing:
// every number gives the same placeholder, so late-bound calls through it find no member.
namespace Lorvinia
{
    public static class ProtectedResources
    {
        public const string Placeholder = "<hidden>";

        public static string DecodeString(int id)
        {
            return Placeholder;
        }
    }
}
