// Stand-in for WPF's clipboard (not the real PresentationCore): the AutoCAD host process carries
// WPF, Mono has none. It hands the data on to the Windows Forms clipboard, which Mono serves.
namespace System.Windows
{
    public static class Clipboard
    {
        public static void SetDataObject(object data, bool copy) => System.Windows.Forms.Clipboard.SetDataObject(data, copy);
    }
}
