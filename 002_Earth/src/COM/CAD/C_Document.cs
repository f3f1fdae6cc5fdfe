using Microsoft.VisualBasic.CompilerServices;

namespace Earth.COM.CAD
{
    /// <summary>
    /// One drawing, reached by late binding on the document object the caller hands in.
    /// </summary>
    public class C_Document : C_Object
    {
        public C_Document(object doc)
        {
            this.CadObj = doc;
        }

        public C_Layers Layers => new C_Layers(this.GetObject("Layers"));

        public C_Utility Utility => new C_Utility(this.GetObject("Utility"));

        /// <summary>
        /// Adds a selection set of that name to the drawing.
        /// </summary>
        public C_SelectionSet AddSelectionSet(string name)
        {
            object sets = this.GetObject("SelectionSets");
            return new C_SelectionSet(this, NewLateBinding.LateGet(sets, null, "Add", new object[] { name }, null, null, null));
        }

        public void SendCommand(string command)
        {
            this.LateCall("SendCommand", command);
        }

        public object GetVariable(string name)
        {
            return this.GetObject("GetVariable", name);
        }
    }
}
