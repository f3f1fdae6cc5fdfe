using System.Drawing;
using System.Windows.Forms;
using Grand;

namespace BasePlate
{
    /// <summary>
    /// 修改水平筋: the new count and grade/diameters of the walls' horizontal bars and of their tie
    /// line. A box left blank, or not read as a count or a spec ("B14", "B14/12"), changes nothing;
    /// the horizontal bars' entries stay for the next time the dialog opens.
    /// </summary>
    class WallModifyForm : Form
    {
        internal static int? Modify_SL;
        internal static JB_2ZJ? Modify_ZJ;
        internal int? Modify_TSL;
        internal JB_2ZJ? Modify_TZJ;
        readonly TextBox[] boxes = new TextBox[4];

        public WallModifyForm()
        {
            Text = "修改水平筋";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            ClientSize = new Size(240, 160);
            string[] names = { "水平筋根数", "水平筋钢筋", "拉筋根数", "拉筋钢筋" };
            for (int i = 0; i < 4; i++)
            {
                Controls.Add(new Label { Text = names[i], Location = new Point(10, 13 + i * 28), AutoSize = true });
                boxes[i] = new TextBox { Name = names[i], Location = new Point(100, 10 + i * 28), Width = 130 };
                Controls.Add(boxes[i]);
            }
            boxes[0].Text = Modify_SL.ToString();
            boxes[1].Text = Modify_ZJ.ToString();
            var ok = new Button { Text = "确定", DialogResult = DialogResult.OK, Location = new Point(70, 125) };
            var cancel = new Button { Text = "取消", DialogResult = DialogResult.Cancel, Location = new Point(155, 125) };
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
            FormClosing += (s, e) =>
            {
                if (DialogResult != DialogResult.OK)
                    return;
                Modify_SL = Count(boxes[0].Text);
                Modify_ZJ = Spec(boxes[1].Text);
                Modify_TSL = Count(boxes[2].Text);
                Modify_TZJ = Spec(boxes[3].Text);
            };
        }

        static int? Count(string t)
        {
            int v;
            return int.TryParse(t.Trim(), out v) && v >= 0 ? v : (int?)null;
        }

        static JB_2ZJ? Spec(string t)
        {
            return JB_2ZJ.Extract(ref t);
        }
    }
}
