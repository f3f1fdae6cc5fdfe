/*
 * Builds one collapsible section: a 25 px header button with the content control placed 1 px below
 * it. A click on the header, or setting Fold, toggles the height between the header alone and the
 * header plus content. It then asks the owning CollapsiblePanel to re-stack all sections. The
 * header and content follow the section's width less 5 px, except while a toggle is under way.
 */
namespace EControls
{
    using System;
    using System.Windows.Forms;
    using System.Drawing;

    public class PanelTerm : Panel
    {
        /// <summary>
        /// The owning stack, called back after each height change; it is null for a section from
        /// the parameterless constructor until the collection sets it.
        /// </summary>
        internal CollapsiblePanel FPanel;

        private Button button;

        private Control control;

        /// <summary>
        /// true means expanded; the fold argument and the Fold property use the same sense.
        /// </summary>
        private bool isOpen = true;

        /// <summary>
        /// Set only during a toggle, so OnSizeChanged leaves the widths alone while the height
        /// changes.
        /// </summary>
        private bool isSizeChanged;

        public PanelTerm(CollapsiblePanel pl, Control c, string n, bool fold)
        {
            FPanel = pl;  
            button = new Button();
            button.FlatStyle = FlatStyle.Popup;
            button.Text = n;
            button.Width = this.Width;
            button.Height = 25;
            button.MouseClick += new MouseEventHandler(button_Click);
            control = c;
            control.Width = this.Width;
            control.Top = button.Bottom + 1;
            this.Controls.Add(button);
            this.Controls.Add(control);

            // For example, 100 px of content gives a section 126 px tall when open and 25 px when
            // folded.
            isOpen = fold;
            if (!fold)
            {
                this.Height = button.Height;
            }
            else
            {
                this.Height = control.Height + button.Height + 1;
            }
        }

        public PanelTerm(CollapsiblePanel pl, Control c, Image im, ContentAlignment ImageAlign, TextImageRelation tir, string n, bool fold)
        {
            FPanel = pl;
            button = new Button();
            button.FlatStyle = FlatStyle.Popup;
            button.Text = n;
            button.Width = this.Width;
            button.Height = 25;
            button.MouseClick += new MouseEventHandler(button_Click);
            button.Image = im;
            button.ImageAlign = ImageAlign;
            button.TextImageRelation = tir;
            control = c;
            control.Width = this.Width;
            control.Top = button.Bottom + 1;
            this.Controls.Add(button);
            this.Controls.Add(control);

            isOpen = fold;
            if (!fold)
            {
                this.Height = button.Height;
            }
            else
            {
                this.Height = control.Height + button.Height + 1;
            }
        }

        /// <summary>
        /// An empty section as the form designer creates it: its content is an empty holder,
        /// PanelHeight high, that AddControl replaces; it starts open.
        /// </summary>
        public PanelTerm() : this(null, new Panel { Height = 0 }, "", true)
        {
        }

        /// <summary>
        /// The caption on the header button.
        /// </summary>
        public override string Text
        {
            // Falls back to the panel's own text whenever no button exists yet.
            get { return button == null ? base.Text : button.Text; }
            set { if (button == null) base.Text = value; else button.Text = value; }
        }

        public Font CaptionFont
        {
            get { return button.Font; }
            set { button.Font = value; }
        }

        public Image ImageA
        {
            get { return button.Image; }
            set { button.Image = value; }
        }

        public ContentAlignment TextAlign
        {
            get { return button.TextAlign; }
            set { button.TextAlign = value; }
        }

        /// <summary>
        /// Height of the content while the section is open.
        /// </summary>
        public int PanelHeight
        {
            get { return control.Height; }
            set
            {
                control.Height = value;
                // A folded section keeps its height, and the new content height shows on the next
                // unfold.
                if (isOpen)
                {
                    this.Height = control.Height + button.Height + 1;
                }
                if (FPanel != null)
                {
                    FPanel.PanelSizeChanged();
                }
            }
        }

        /// <summary>
        /// Makes c the content in the holder's place, so the section is its parent.
        /// </summary>
        public void AddControl(Control c)
        {
            // Takes the current content's position and size, so a PanelHeight set earlier carries
            // over.
            c.Bounds = control.Bounds;
            this.Controls.Remove(control);
            control = c;
            this.Controls.Add(c);
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            // Returning here also skips base.OnSizeChanged, so no SizeChanged event is raised
            // during a toggle.
            if (isSizeChanged)
            {
                return;
            }
            if (button != null)
            {
                button.Width = this.Width - 5;
            }
            if (control != null)
            {
                control.Width = this.Width - 5;
            }
            base.OnSizeChanged(e);
        }

        private void button_Click(object sender, EventArgs e)
        {
            isSizeChanged = true;
            // The height must be set before PanelSizeChanged, which sums the section heights.
            // isOpen flips only at the end, so this branch reads the state from before the click.
            if (isOpen)
            {
                this.Height = 25;
            }
            else
            {
                this.Height = control.Height + button.Height + 1;
            }
            FPanel.PanelSizeChanged();
            if (button != null)
            {
                button.Width = this.Width - 5;
            }
            if (control != null)
            {
                control.Width = this.Width - 5;
            }
            isOpen = !isOpen;
            isSizeChanged = false;
        }

        /// <summary>
        /// 获取或设置状态
        /// </summary>
        public bool Fold
        {
            get { return isOpen; }
            set
            {
                if (isOpen == value)
                {
                    return;
                }
                // Toggles through the same path as a header click, passing null arguments that the
                // handler does not read.
                button_Click(null, null);
            }
        }
    }
}
