// Stand-in for WPF's clipboard (not the real PresentationCore): the AutoCAD host process carries
// WPF, Mono has none, and Mono's Windows Forms clipboard carries text and pictures only. The data
// is kept for the process: GetDataObject gives it back.
namespace System.Windows
{
    public static class Clipboard
    {
        private static System.Windows.Forms.DataObject data = new System.Windows.Forms.DataObject();
        public static void SetDataObject(object data, bool copy) => Clipboard.data = new System.Windows.Forms.DataObject(data);
        public static System.Windows.Forms.IDataObject GetDataObject() => data;
    }
}
