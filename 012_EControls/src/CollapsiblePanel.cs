/*
 * Stacks collapsible sections in a top-down FlowLayoutPanel inside this scrolling panel. It keeps
 * that inner panel as wide as this control and as tall as all its sections, so AutoScroll shows a
 * scrollbar once they overflow. Sections come either from the designer through Items.AddRange or
 * from the Add overloads. Each section keeps a reference back here and calls PanelSizeChanged when
 * it folds or its height changes, which re-stacks the sections and resizes the inner panel.
 * EndInit runs the same recalculation once the designer has set every section's properties.
 */
namespace EControls
{
    using System;
    using System.Windows.Forms;
    using System.Drawing;


    public class CollapsiblePanel : System.Windows.Forms.Panel, System.ComponentModel.ISupportInitialize
    {

        /// <summary>
        /// The inner panel that holds the sections; its height is the running total the scrollbar
        /// depends on.
        /// </summary>
        private FlowLayoutPanel FPanel;

        /// <summary>
        /// 构造函数
        /// </summary>
        public CollapsiblePanel()
        {
            this.AutoScroll = true;
            FPanel = new FlowLayoutPanel();
            FPanel.FlowDirection = FlowDirection.TopDown;
            FPanel.Height = 0;
            FPanel.Width = 0;
            // Keeps every section's width matched to the inner panel whenever the inner panel's
            // size changes.
            FPanel.SizeChanged += new EventHandler(FlowLayoutPanelSizeChanged);
            FPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.Controls.Add(FPanel);
            Items = new TermCollection(this);
        }

        /// <summary>
        /// The sections, as the form designer fills them.
        /// </summary>
        public TermCollection Items { get; private set; }

        public class TermCollection
        {
            private CollapsiblePanel owner;

            internal TermCollection(CollapsiblePanel owner)
            {
                this.owner = owner;
            }

            /// <summary>
            /// Stacks sections made empty by the designer; their controls come later through AddControl.
            /// </summary>
            public void AddRange(PanelTerm[] terms)
            {
                foreach (PanelTerm term in terms)
                {
                    // Gives each designer-made section its owner, so its fold and PanelHeight
                    // changes can call back into PanelSizeChanged.
                    term.FPanel = owner;
                    owner.FPanel.Controls.Add(term);
                }
                owner.FPanel.Width = owner.Width;
                owner.PanelSizeChanged();
            }

            /// <summary>
            /// A section for a plug-in's control, its image before the caption.
            /// </summary>
            public void AddItemControl(Control c, string n, bool fold, Image im)
            {
                owner.Add(c, im, ContentAlignment.MiddleLeft, TextImageRelation.ImageBeforeText, n, fold);
            }
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
            PanelSizeChanged();
        }


        /// <summary>
        /// 添加项
        /// </summary>
        public void Add(Control c, string n, bool fold)
        {
            PanelTerm term = new PanelTerm(this, c, n, fold);
            term.Width = FPanel.Width;
            FPanel.Controls.Add(term);
            FPanel.Width = this.Width;
            // Grows the stack by one step instead of summing again: a 25 px folded section adds 31
            // px.
            FPanel.Height += (term.Height + 6);
        }

        /// <summary>
        /// 添加项
        /// </summary>
        public void Add(Control c, Image im, ContentAlignment ImageAlign, TextImageRelation tir, string n, bool fold)
        {
            PanelTerm term = new PanelTerm(this, c, im, ImageAlign, tir, n, fold);
            term.Width = FPanel.Width;
            FPanel.Controls.Add(term);
            FPanel.Width = this.Width;
            FPanel.Height += (term.Height + 6);
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            // Uses the client width so the inner panel fits beside a vertical scrollbar; the size
            // change then widens each section through FlowLayoutPanelSizeChanged.
            FPanel.Width = this.ClientSize.Width;
            base.OnSizeChanged(e);
        }


        private void FlowLayoutPanelSizeChanged(object sender, EventArgs e)
        {
            FlowLayoutPanel fp = (FlowLayoutPanel)sender;
            for (int i = 0; i < fp.Controls.Count; i++)
            {
                fp.Controls[i].Width = fp.Width;
            }
        }

        internal void PanelSizeChanged()
        {
            if (FPanel == null)
            {
                return;
            }
            // Sums every section's height plus 6 px: sections of 25 and 126 px give 25 + 6 + 126 +
            // 6 = 163.
            int top = 0;
            for (int i = 0; i < FPanel.Controls.Count; i++)
            {
                FPanel.Controls[i].Width = FPanel.Width;
                top += (FPanel.Controls[i].Height + 6);
            }
            FPanel.Height = top;
        }
    }
}
