// Stand-in for the items of the third-party ribbon control (RibbonItem, RibbonButton,
// RibbonTextBox, RibbonComboBox, RibbonCheckBox, RibbonLabel, RibbonSeparator) that BasePlate's
// MForm and EForm use; only the members they call. Each item is shown as a plain WinForms control
// (button, label and text box, check box, label, line) made when its tab page is built; setting a
// property afterwards updates it. Buttons raise Click, text boxes TextBoxTextChanged, and a
// combo box's drop-down raises DropDownItemClicked after choosing the item.
using System.Drawing;

namespace System.Windows.Forms
{
    public enum RibbonButtonStyle { Normal, DropDown, SplitDropDown }

    public enum RibbonArrowDirection { Up, Down, Right, Left }

    public class RibbonItemEventArgs : EventArgs
    {
        public RibbonItemEventArgs(RibbonItem item)
        {
            Item = item;
        }

        public RibbonItem Item { get; private set; }
    }

    public class RibbonItem
    {
        internal RibbonPanel Owner;
        /// <summary>The control that shows the item, once its page is built.</summary>
        protected Control host;
        protected Font font;
        private string text;
        private bool enabled = true;
        private Image image, smallImage;

        public string Text { get { return text; } set { text = value; Sync(); } }

        public bool Enabled { get { return enabled; } set { enabled = value; Sync(); } }

        public Image Image { get { return image; } set { image = value; Sync(); } }

        public Image SmallImage { get { return smallImage; } set { smallImage = value; Sync(); } }

        public string ToolTip { get; set; }

        public Size MinimumSize { get; set; }

        public Size MaximumSize { get; set; }

        public RibbonElementSizeMode MaxSizeMode { get; set; }

        public event EventHandler Click;

        /// <summary>Items are large unless limited to medium or compact.</summary>
        protected bool Large
        {
            get { return MaxSizeMode != RibbonElementSizeMode.Medium && MaxSizeMode != RibbonElementSizeMode.Compact; }
        }

        internal void PerformClick()
        {
            Click?.Invoke(this, EventArgs.Empty);
        }

        internal Control CreateHost(ToolTip tip, Font font)
        {
            this.font = font;
            host = Create();
            Sync();
            if (!string.IsNullOrEmpty(ToolTip)) tip.SetToolTip(host, ToolTip);
            return host;
        }

        protected virtual Control Create()
        {
            return new Label { AutoSize = false, TextAlign = ContentAlignment.MiddleLeft };
        }

        /// <summary>Shows the item's values on its control.</summary>
        protected virtual void Sync()
        {
            if (host == null) return;
            host.Text = Text;
            host.Enabled = Enabled;
            host.Size = new Size(Measure(Text) + 4, 20);
        }

        protected int Measure(string s)
        {
            return TextRenderer.MeasureText(s ?? "", font).Width;
        }

        /// <summary>The arrow that opens a drop-down.</summary>
        protected static Label Arrow()
        {
            return new Label { Text = "▾", TextAlign = ContentAlignment.MiddleCenter, Padding = Padding.Empty };
        }

        /// <summary>
        /// Opens a menu of items under c; picking one hands it to picked.
        /// </summary>
        protected static void ShowDropDown(Control c, RibbonCollection<RibbonItem> items, Action<RibbonItem> picked)
        {
            ContextMenuStrip menu = new ContextMenuStrip();
            foreach (RibbonItem item in items)
            {
                if (item is RibbonSeparator)
                {
                    menu.Items.Add(new ToolStripSeparator());
                    continue;
                }
                RibbonItem it = item;
                ToolStripMenuItem mi = new ToolStripMenuItem(item.Text, item.SmallImage ?? item.Image);
                mi.Enabled = item.Enabled;
                mi.Click += (s, e) => picked(it);
                menu.Items.Add(mi);
            }
            menu.Show(c, new Point(0, c.Height));
        }
    }

    public class RibbonButton : RibbonItem
    {
        private Label arrow;

        public RibbonButton()
        {
            DropDownItems = new RibbonCollection<RibbonItem>(null);
        }

        public RibbonButton(string text) : this()
        {
            Text = text;
        }

        public RibbonButtonStyle Style { get; set; }

        /// <summary>
        /// The direction is only stored. This stub always draws the drop-down arrow as a
        /// down-pointing "▾" (see Arrow), while the ribbon control draws it pointing the way this
        /// property names.
        /// </summary>
        public RibbonArrowDirection DropDownArrowDirection { get; set; }

        public RibbonCollection<RibbonItem> DropDownItems { get; private set; }

        /// <summary>
        /// A button; a drop-down button opens its items, a split one has an arrow beside it that does.
        /// </summary>
        protected override Control Create()
        {
            Button b = new Button();
            b.FlatStyle = FlatStyle.Flat;
            b.FlatAppearance.BorderSize = 0;
            b.Click += (s, e) =>
            {
                if (Style == RibbonButtonStyle.DropDown) ShowDropDown(b, DropDownItems, i => i.PerformClick());
                else PerformClick();
            };
            if (Style != RibbonButtonStyle.SplitDropDown) return b;
            Panel split = new Panel();
            arrow = Arrow();
            arrow.Click += (s, e) => ShowDropDown(split, DropDownItems, i => i.PerformClick());
            split.Controls.Add(b);
            split.Controls.Add(arrow);
            return split;
        }

        protected override void Sync()
        {
            if (host == null) return;
            Button b = (Button)(arrow == null ? host : host.Controls[0]);
            b.Text = MaxSizeMode == RibbonElementSizeMode.Compact ? "" : Text;
            b.Enabled = Enabled;
            if (Large)
            {
                b.Image = Image;
                b.TextImageRelation = TextImageRelation.ImageAboveText;
                b.TextAlign = ContentAlignment.BottomCenter;
                b.Size = new Size(Math.Max(Measure(b.Text) + 10, Math.Max(40, MinimumSize.Width)), RibbonPanel.ColumnHeight);
            }
            else
            {
                b.Image = SmallImage;
                b.ImageAlign = ContentAlignment.MiddleLeft;
                b.TextImageRelation = TextImageRelation.ImageBeforeText;
                b.Size = new Size(Math.Max(Measure(b.Text) + 26, MinimumSize.Width), 20);
            }
            if (MaximumSize.Width > 0) b.Width = Math.Min(b.Width, MaximumSize.Width);
            host.Size = b.Size;
            if (arrow != null)
            {
                arrow.Bounds = new Rectangle(b.Width, 0, 14, b.Height);
                host.Width = arrow.Right;
            }
        }
    }

    public class RibbonTextBox : RibbonItem
    {
        private string textBoxText = "";
        protected Label label;
        protected TextBox box;

        public int TextBoxWidth { get; set; } = 100;

        public int LabelWidth { get; set; }

        public string Value { get; set; }

        /// <summary>The text in the box, kept in step with what is typed.</summary>
        public string TextBoxText
        {
            get { return textBoxText; }
            set
            {
                textBoxText = value ?? "";
                if (box != null && box.Text != textBoxText) box.Text = textBoxText;
            }
        }

        public event EventHandler TextBoxTextChanged;

        protected override Control Create()
        {
            Panel p = new Panel();
            label = new Label();
            label.TextAlign = ContentAlignment.MiddleRight;
            label.ImageAlign = ContentAlignment.MiddleLeft;
            box = new TextBox();
            box.Text = textBoxText;
            box.TextChanged += (s, e) =>
            {
                textBoxText = box.Text;
                TextBoxTextChanged?.Invoke(this, e);
            };
            p.Controls.Add(label);
            p.Controls.Add(box);
            return p;
        }

        protected override void Sync()
        {
            if (host == null) return;
            label.Text = Text;
            label.Image = Image;
            label.Size = new Size(LabelWidth > 0 ? LabelWidth : Measure(Text) + 4 + (Image == null ? 0 : 18), 20);
            box.Bounds = new Rectangle(label.Right, 0, TextBoxWidth, 20);
            host.Enabled = Enabled;
            host.Size = new Size(box.Right + 2, 20);
        }
    }

    public class RibbonComboBox : RibbonTextBox
    {
        private RibbonItem selected;

        public delegate void RibbonItemEventHandler(object sender, RibbonItemEventArgs e);

        public event RibbonItemEventHandler DropDownItemClicked;

        public RibbonComboBox()
        {
            DropDownItems = new RibbonCollection<RibbonItem>(null);
        }

        public RibbonCollection<RibbonItem> DropDownItems { get; private set; }

        /// <summary>The chosen drop-down item; its text shows in the box.</summary>
        public RibbonItem SelectedItem
        {
            get { return selected; }
            set
            {
                selected = value;
                if (value != null) TextBoxText = value.Text;
            }
        }

        protected override Control Create()
        {
            Control p = base.Create();
            Label arrow = Arrow();
            arrow.Size = new Size(14, 20);
            arrow.Click += (s, e) => ShowDropDown(box, DropDownItems, Pick);
            p.Controls.Add(arrow);
            return p;
        }

        protected override void Sync()
        {
            base.Sync();
            if (host == null) return;
            host.Controls[2].Left = box.Right;
            host.Width += 14;
        }

        private void Pick(RibbonItem item)
        {
            SelectedItem = item;
            item.PerformClick();
            DropDownItemClicked?.Invoke(this, new RibbonItemEventArgs(item));
        }
    }

    public class RibbonCheckBox : RibbonItem
    {
        protected override Control Create()
        {
            CheckBox c = new CheckBox();
            c.Click += (s, e) => PerformClick();
            return c;
        }

        protected override void Sync()
        {
            base.Sync();
            if (host != null) host.Width += 18;
        }
    }

    public class RibbonLabel : RibbonItem
    {
    }

    public class RibbonSeparator : RibbonItem
    {
        protected override Control Create()
        {
            return new Label { BorderStyle = BorderStyle.Fixed3D, Size = new Size(2, RibbonPanel.ColumnHeight) };
        }

        protected override void Sync()
        {
        }
    }
}
