// Stand-in for the protector's runtime that EvvaNor's obfuscated files call: the numbered string
// look-ups (StringTable.StringTable, and NativeBridge.ResolveString for the resource names) and the
// tree's start-up call (InitializeDependencies). Compiled into EvvaNor. It decodes nothing: every
// look-up returns the placeholder "#" and the number, and the start-up call does nothing.
namespace StringTable
{
    internal static class StringTable
    {
        internal static string f1E52Jtgp3(int id) => "#" + id;
        internal static string GetString(int id) => "#" + id;
    }
}

namespace Security.Licensing
{
    internal static class NativeBridge
    {
        internal static string ResolveString(int id) => "#" + id;
    }
}

namespace EvvaNor
{
    public partial class TreeViews_mb
    {
        /// <summary>The protector's start-up call in the tree's constructor: does nothing.</summary>
        private void InitializeDependencies() { }
    }
}
