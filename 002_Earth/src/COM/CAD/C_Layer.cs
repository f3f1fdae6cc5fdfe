/*
 * Wraps a late-bound layer object and exposes its color as an EntityColor, using the same C_Object
 * helpers and decoded member names as C_Entity.
 */
namespace Earth.COM.CAD
{
    using Microsoft.VisualBasic.CompilerServices;
    using Lorvinia;
    using System.Runtime.CompilerServices;

    public class C_Layer : C_Object
    {
        // Methods
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal C_Layer(object c)
        {
            // Unlike C_Entity, no document is kept, so only the wrapped object is available to the
            // getter.
            base.CadObj = c;
        }

        // Properties
        public EntityColor Color
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Mirrors C_Entity.Color without the layer branch. Only 0xc3 reads a third member
                // to index C_Utility.ColorIndexes, and 0xc2 returns the same (index, value) pair
                // as every other index.
                object cadObj = base.GetObject(ProtectedResources.DecodeString(3128), new object[0]);
                int index = Conversions.ToInteger(NewLateBinding.LateGet(cadObj, null, ProtectedResources.DecodeString(3150), null, null, null, null));
                long num2 = Conversions.ToLong(NewLateBinding.LateGet(cadObj, null, ProtectedResources.DecodeString(3176), null, null, null, null));
                if (index == 0xc2)
                {
                    return new EntityColor(0xc2, (int) num2);
                }
                if (index == 0xc3)
                {
                    int num3 = Conversions.ToInteger(NewLateBinding.LateGet(cadObj, null, ProtectedResources.DecodeString(3202), null, null, null, null));
                    return new EntityColor(0xc3, C_Utility.ColorIndexes[num3]);
                }
                return new EntityColor(index, (int) num2);
            }
        }
    }
}
