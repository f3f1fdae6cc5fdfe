using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace BasePlate
{
    /// <summary>
    /// Edits a bar end (弯钩) in the property grid: a small dialog takes its text ("90~150", "S",
    /// "135~100+90~200") as the end's converter reads it; blank text means no end.
    /// </summary>
    class WanGouEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return UITypeEditorEditStyle.Modal;
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            using (var f = new Form { Text = "弯钩", FormBorderStyle = FormBorderStyle.FixedDialog, ClientSize = new Size(240, 56), StartPosition = FormStartPosition.CenterParent })
            {
                var box = new TextBox { Dock = DockStyle.Top, Text = value == null ? "" : value.ToString() };
                var ok = new Button { Dock = DockStyle.Bottom, Text = "确定", DialogResult = DialogResult.OK };
                f.Controls.Add(box);
                f.Controls.Add(ok);
                f.AcceptButton = ok;
                var svc = provider == null ? null : (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
                var r = svc != null ? svc.ShowDialog(f) : f.ShowDialog();
                return r == DialogResult.OK ? SteelEnd.NewEnd(box.Text) : value;
            }
        }
    }
}
