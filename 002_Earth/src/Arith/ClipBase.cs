/*
 * Generic class with no members beyond an empty public constructor.
 */
using System.Runtime.CompilerServices;

namespace Earth.Arith
{
    internal class ClipBase<T>
    {
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 public ClipBase()
	{
	}
    }
}
