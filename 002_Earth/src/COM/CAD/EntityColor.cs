/*
 * Carries a color as two integers, the ColorMethod code and the Color value, filled by the Color
 * getters.
 */
namespace Earth.COM.CAD
{
    using System.Runtime.CompilerServices;

    public struct EntityColor
    {
        // Fields
        public int ColorMethod;
        public int Color;

        // Methods
        [MethodImpl(MethodImplOptions.NoInlining)]
        public EntityColor(int t, int v)
        {
            this.ColorMethod = t;
            this.Color = v;
        }
    }
}
