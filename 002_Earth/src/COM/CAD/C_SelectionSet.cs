/*
 * Wraps a late-bound selection set and keeps its owning C_Document, so entities fetched by index
 * carry that document. Interactive selection is forwarded by name, with or without filters. Delete
 * looks the set up again by its Name through the document's ActiveSelectionSet and deletes that
 * result.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Earth.COM.CAD
{
    public class C_SelectionSet : C_Object
    {
        // Fields
        private C_Document Document;

        // Properties
        public int Count => Conversions.ToInteger(this.LateGet("Count", new object[0]));
        public string Name => Conversions.ToString(this.LateGet("Name", new object[0]));
        public C_Entity this[int index] => new C_Entity(this.GetObject("Item", new object[] { index }), this.Document);

        // Constructors
        internal C_SelectionSet(C_Document doc, object c) : base()
        {
            this.Document = doc;
            this.CadObj = c;
        }

        // Methods
        public void SelectOnScreen()
        {
            this.LateCall("SelectOnScreen", new object[0]);
        }

        /// <summary>
        /// FilterType and FilterData go through as two positional arguments in that order,
        /// unchecked, so matching their lengths is up to the caller.
        /// </summary>
        public void SelectOnScreen(short[] FilterType, object[] FilterData)
        {
            this.LateCall("SelectOnScreen", new object[] { FilterType, FilterData });
        }

        public void Delete()
        {
            // Any failure, including a null Document, is swallowed, so Delete gives no sign when
            // nothing was removed.
            try
            {
                ProjectData.ClearProjectError();
                _ = NewLateBinding.LateCall(
                    NewLateBinding.LateGet(this.Document.CadObj, null, "ActiveSelectionSet", new object[] { this.Name }, null, null, null),
                    null, 
                    "Delete", 
                    new object[0], 
                    null, 
                    null, 
                    null, 
                    true
                );
            }
            catch
            {
            }
        }
    }
}
