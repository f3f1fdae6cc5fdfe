using System;
using System.Drawing;
using System.Windows.Forms;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// The autosave dialog the ribbon and the autosave timer open: it sets the timer's interval in
    /// minutes and saves (OK). Unless the user answers, it saves by itself after a few seconds, so
    /// an unattended autosave still writes the file. The timer waits while it is open.
    /// </summary>
    class SaveForm : Form
    {
        internal const int Seconds = 5;
        readonly NumericUpDown minutes = new NumericUpDown { Minimum = 1, Maximum = 60, Location = new Point(110, 12), Width = 60 };
        readonly Timer countdown = new Timer { Interval = Seconds * 1000 };

        public SaveForm(Timer autosave)
        {
            autosave.Stop();
            Text = "自动保存";
            ClientSize = new Size(260, 90);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            minutes.Value = Math.Max(1, Math.Min(60, autosave.Interval / 60000));
            minutes.ValueChanged += (s, e) => { countdown.Stop(); autosave.Interval = (int)minutes.Value * 60000; };
            var ok = new Button { Text = "保存", DialogResult = DialogResult.OK, Location = new Point(90, 52) };
            var cancel = new Button { Text = "取消", DialogResult = DialogResult.Cancel, Location = new Point(175, 52) };
            Controls.AddRange(new Control[] { new Label { Text = "间隔(分钟)", Location = new Point(12, 15), AutoSize = true }, minutes, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
            countdown.Tick += (s, e) => { countdown.Stop(); DialogResult = DialogResult.OK; };
            Shown += (s, e) => countdown.Start();
            FormClosed += (s, e) => countdown.Dispose();
        }
    }

    /// <summary>The canvas's pick box and crosshair settings.</summary>
    class ToolForm : Form
    {
        public ToolForm()
        {
            Text = "鼠标设置";
            ClientSize = new Size(260, 110);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            var box = new NumericUpDown { Minimum = 1, Maximum = 50, Value = Math.Max(1, Math.Min(50, SnowDraw.SELEBOX)), Location = new Point(110, 12) };
            var cross = new NumericUpDown { Minimum = 1, Maximum = 500, Value = Math.Max(1, Math.Min(500, SnowDraw.CROSSBOX)), Location = new Point(110, 42) };
            var ok = new Button { Text = "确定", DialogResult = DialogResult.OK, Location = new Point(175, 76) };
            Controls.AddRange(new Control[] { new Label { Text = "选择框大小", Location = new Point(12, 15), AutoSize = true }, box, new Label { Text = "十字线大小", Location = new Point(12, 45), AutoSize = true }, cross, ok });
            AcceptButton = ok;
            ok.Click += (s, e) => { SnowDraw.SELEBOX = (int)box.Value; SnowDraw.CROSSBOX = (int)cross.Value; };
        }
    }
}

namespace BasePlate.关于
{
    /// <summary>The program's name and version.</summary>
    class FormAbout : Form
    {
        public FormAbout()
        {
            Text = "关于软件";
            ClientSize = new Size(300, 110);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            var ok = new Button { Text = "确定", DialogResult = DialogResult.OK, Location = new Point(210, 76) };
            Controls.AddRange(new Control[] { new Label { Text = Application.ProductName + "  " + Application.ProductVersion, Location = new Point(12, 20), AutoSize = true }, ok });
            AcceptButton = ok;
        }
    }
}
