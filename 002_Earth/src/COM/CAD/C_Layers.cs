/*
 * Wraps a late-bound layer collection: Count is read by name, and both indexers pass an int or
 * string key to Item and wrap each result in a new C_Layer.
 */
using Microsoft.VisualBasic.CompilerServices;

namespace Earth.COM.CAD
{
    public class C_Layers : C_Object
    {
        // Properties
        public int Count => Conversions.ToInteger(this.LateGet("Count", new object[0]));
        public C_Layer this[int index] => new C_Layer(this.GetObject("Item", new object[] { index }));
        public C_Layer this[string index] => new C_Layer(this.GetObject("Item", new object[] { index }));

        // Constructors
        internal C_Layers(object c) : base()
        {
            this.CadObj = c;
        }
    }
}
