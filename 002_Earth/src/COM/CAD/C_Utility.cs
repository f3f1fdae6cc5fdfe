/*
 * Wraps a late-bound utility object for interactive point input and holds a shared color table.
 * Both GetPoint overloads call the wrapped object's GetPoint by name with a base-point slot
 * followed by the prompt. The first overload leaves the base point unset, and the second passes
 * pf. Each returns the result as a double array, or null when the call or the cast throws.
 * ColorIndexes is a static int array filled once by the static constructor, and the GetPoint
 * methods do not touch it.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;
using System.Reflection;

namespace Earth.COM.CAD
{
    public class C_Utility : C_Object
    {
        // Fields
        public static int[] ColorIndexes;

        // Constructors
        internal C_Utility(object c) : base()
        {
            this.CadObj = c;
        }

        // Methods
        public double[] GetPoint(string txt)
        {
            object[] args;
            bool[] copyBack;
            
            try
            {
                // Missing.Value fills the base-point position, so the call is made with the prompt
                // alone.
                args = new object[] { Missing.Value, txt };
                // copyBack makes written-back values land in the local args array, which is then
                // discarded, so nothing returns to the caller through it.
                copyBack = new bool[] { false, true };
                
                // The result is cast straight to double[]. A value of another type throws
                // InvalidCastException inside the try, which ends in a null return.
                return (double[])RuntimeHelpers.GetObjectValue(
                    NewLateBinding.LateGet(
                        this.CadObj, 
                        null, 
                        "GetPoint", 
                        args, 
                        null, 
                        null, 
                        copyBack
                    )
                );
            }
            catch (Exception ex)
            {
                // Setting and then clearing the project error leaves no error in the VB Err state
                // after a failed pick.
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
            
            // Null is the only failure signal for any exception from the call or the cast, so
            // callers must test for it before indexing.
            return null;
        }

        public double[] GetPoint(string txt, double[] pf)
        {
            object[] args;
            bool[] copyBack;

            try
            {
                // pf takes the slot the one-argument overload fills with Missing.Value, so it
                // becomes the base point.
                args = new object[] { RuntimeHelpers.GetObjectValue(pf), txt };
                // Both arguments are marked for write-back here, but they still only update the
                // local args array.
                copyBack = new bool[] { true, true };
                
                return (double[])RuntimeHelpers.GetObjectValue(
                    NewLateBinding.LateGet(
                        this.CadObj, 
                        null, 
                        "GetPoint", 
                        args, 
                        null, 
                        null, 
                        copyBack
                    )
                );
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
            
            return null;
        }

        // 静态构造函数
        static C_Utility()
        {
            // Exactly 256 entries, 25 rows of ten plus six, so valid indexes run from 0 to 255;
            // any other index throws IndexOutOfRangeException.
            ColorIndexes = new int[]
            {
                16777215, 16711680, 16776960, 65280, 65535, 255, 16711935, 16777215, 16777215, 16777215,
                16711680, 16744319, 10813440, 10834514, 8323072, 8339263, 4980736, 4990502, 2490368, 2495251,
                16727808, 16752511, 10823936, 10839890, 8331008, 8343359, 4985600, 4992806, 2492672, 2496275,
                16744192, 16760703, 10834432, 10845266, 8339200, 8347455, 4990464, 4995366, 2495232, 2497555,
                16760576, 16768895, 10845184, 10850642, 8347392, 8351551, 4995328, 4997670, 2497536, 2498835,
                16776960, 16777087, 10855680, 10855762, 8355584, 8355647, 5000192, 5000230, 2500096, 2500115,
                12582656, 14679935, 8168704, 9545042, 6258432, 7307071, 3755008, 4344870, 1844736, 2172435,
                8388352, 12582783, 5416192, 8168786, 4161280, 6258495, 2509824, 3755046, 1254912, 1844755,
                4194048, 10485631, 2729216, 6792530, 2064128, 5209919, 1264640, 3099686, 599552, 1517075,
                65280, 8388479, 42240, 5416274, 32512, 4161343, 19456, 2509862, 9728, 1254931,
                65343, 8388511, 42281, 5416295, 32543, 4161359, 19475, 2509871, 9737, 1254935,
                65407, 8388543, 42322, 5416316, 32575, 4161375, 19494, 2509881, 9747, 1254940,
                65471, 8388575, 42364, 5416337, 32607, 4161391, 19513, 2509890, 9756, 1254945,
                65535, 8388607, 42405, 5416357, 32639, 4161407, 19532, 2509900, 9766, 1254950,
                49151, 8380415, 31909, 5411237, 24447, 4157311, 14668, 2507340, 7206, 1253670,
                32767, 8372223, 21157, 5405861, 16255, 4153215, 9804, 2505036, 4902, 1252390,
                16383, 8364031, 10661, 5400485, 8063, 4149119, 4940, 2502476, 2342, 1251110,
                255, 8355839, 165, 5395109, 127, 4145023, 76, 2500172, 38, 1250086,
                4129023, 10452991, 2687141, 6771365, 2031743, 5193599, 1245260, 3089996, 589862, 1512230,
                8323327, 12550143, 5374117, 8147621, 4128895, 6242175, 2490444, 3745356, 1245222, 1839910,
                12517631, 14647295, 8126629, 9523877, 6226047, 7290751, 3735628, 4335180, 1835046, 2167590,
                16711935, 16744447, 10813605, 10834597, 8323199, 8339327, 4980812, 4990540, 2490406, 2495270,
                16711871, 16744415, 10813564, 10834577, 8323167, 8339311, 4980793, 4990530, 2490396, 2495265,
                16711807, 16744383, 10813522, 10834556, 8323135, 8339295, 4980774, 4990521, 2490387, 2495260,
                16711743, 16744351, 10813481, 10834535, 8323103, 8339279, 4980755, 4990511, 2490377, 2495255,
                5526612, 7763574, 10000536, 12237498, 14474460, 16777215
            };
        }
    }
}
