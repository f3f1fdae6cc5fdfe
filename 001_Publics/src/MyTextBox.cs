/*
 * TextBox given an empty context menu on construction; every new instance, including the one the
 * static constructor makes, replaces the static Instance.
 */
using System.Windows.Forms;

namespace Publics
{
    public class MyTextBox : TextBox
    {
        public static MyTextBox Instance;

        public MyTextBox()
        {
            ContextMenuStrip contextMenuStrip = new ContextMenuStrip();
            MyTextBox.Instance = this;
            MyTextBox.Instance.ContextMenuStrip = contextMenuStrip;
        }

        static MyTextBox()
        {
            MyTextBox.Instance = new MyTextBox();
        }
    }
}
