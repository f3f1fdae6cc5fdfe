/*
 * Wraps a late-bound COM object held in CadObj, reading properties, writing properties and calling
 * methods by name at run time through Visual Basic late binding. Subclasses use the protected
 * helpers, so CadObj must hold the object before any of them runs.
 */
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;

namespace Earth.COM.CAD
{
    public class C_Object
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        protected object GetObject(string name, params object[] vs)
        {
            return RuntimeHelpers.GetObjectValue(NewLateBinding.LateGet(CadObj, null, name, vs, null, null, null));
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        protected object LateGet(string name, params object[] vs)
        {
            // Any failure, such as an unknown member or a COM error, yields null here, whereas
            // GetObject lets the exception propagate.
            try
            {
                return NewLateBinding.LateGet(CadObj, null, name, vs, null, null, null);
            }
            catch
            {
                return null;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        protected void LateSet(string name, params object[] vs)
        {
            NewLateBinding.LateSet(CadObj, null, name, vs, null, null);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        protected object LateCall(string name, params object[] vs)
        {
            return NewLateBinding.LateCall(CadObj, null, name, vs, null, null, null, true);
        }
        public string Handle
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return (string)GetObject("Handle"); }
        }
        internal object CadObj;
    }
}
