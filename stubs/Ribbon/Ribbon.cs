// Stand-in for the third-party Office-style ribbon control (System.Windows.Forms.Ribbon, RibbonTab,
// RibbonPanel) that BasePlate's MForm and EForm build in their designers; no registry serves it.
// Only the members they call. It is drawn with plain WinForms controls: a TabControl with a page
// per visible tab, each page a row of captioned groups (RibbonPanel), each item placed in columns
// by RibbonItems.cs. The orb, caption bar and quick-access bar are not drawn; their settings are
// kept.
using System.Collections.ObjectModel;
using System.Drawing;

namespace System.Windows.Forms
{
    public enum RibbonElementSizeMode { None, DropDown, Overflow, Compact, Medium, Large }

    public enum RibbonOrbStyle { Office_2007, Office_2010 }

    /// <summary>
    /// A collection that tells its owner when an element is added.
    /// </summary>
    public class RibbonCollection<T> : Collection<T>
    {
        private readonly Action<T> added;

        internal RibbonCollection(Action<T> added)
        {
            this.added = added;
        }

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            added?.Invoke(item);
        }
    }

    public class Ribbon : Control
    {
        private readonly TabControl tabs = new TabControl();
        private readonly ToolTip toolTip = new ToolTip();
        private bool minimized;
        private int fullHeight;

        public Ribbon()
        {
            Dock = DockStyle.Top;
            Height = 107;
            tabs.Dock = DockStyle.Fill;
            Controls.Add(tabs);
            Tabs = new RibbonCollection<RibbonTab>(t => { t.Owner = this; Rebuild(); });
            OrbDropDown = new RibbonOrbDropDown();
            QuickAcessToolbar = new RibbonQuickAccessToolbar();
        }

        public RibbonCollection<RibbonTab> Tabs { get; private set; }

        public RibbonOrbDropDown OrbDropDown { get; private set; }

        public RibbonQuickAccessToolbar QuickAcessToolbar { get; private set; }

        public Image OrbImage { get; set; }

        public RibbonOrbStyle OrbStyle { get; set; }

        public bool OrbVisible { get; set; }

        public bool CaptionBarVisible { get; set; }

        public Padding TabsMargin { get; set; }

        /// <summary>
        /// A minimized ribbon shows only its tab strip.
        /// </summary>
        public bool Minimized
        {
            get { return minimized; }
            set
            {
                if (value == minimized) return;
                if (value)
                {
                    fullHeight = Height;
                    Height = tabs.ItemSize.Height + 4;
                }
                else
                {
                    Height = fullHeight;
                }
                minimized = value;
            }
        }

        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            Rebuild();
        }

        /// <summary>
        /// Builds a page for each visible tab; before the ribbon is shown there is nothing to build.
        /// </summary>
        internal void Rebuild()
        {
            if (!Created) return;
            int selected = tabs.SelectedIndex;
            tabs.TabPages.Clear();
            foreach (RibbonTab tab in Tabs)
            {
                if (!tab.Visible) continue;
                TabPage page = new TabPage(tab.Text);
                int x = 0;
                foreach (RibbonPanel panel in tab.Panels)
                {
                    Control group = panel.Build(toolTip, Font);
                    group.Left = x;
                    x += group.Width + 2;
                    page.Controls.Add(group);
                }
                tabs.TabPages.Add(page);
            }
            if (selected >= 0 && selected < tabs.TabCount) tabs.SelectedIndex = selected;
        }
    }

    public class RibbonTab
    {
        internal Ribbon Owner;
        private bool visible = true;

        public RibbonTab()
        {
            Panels = new RibbonCollection<RibbonPanel>(p => { p.Owner = this; Owner?.Rebuild(); });
        }

        public string Text { get; set; }

        public RibbonCollection<RibbonPanel> Panels { get; private set; }

        public bool Visible
        {
            get { return visible; }
            set { visible = value; Owner?.Rebuild(); }
        }
    }

    public class RibbonPanel
    {
        internal RibbonTab Owner;

        /// <summary>Height of the item columns; large items fill one, small ones stack three.</summary>
        internal const int ColumnHeight = 60;

        public RibbonPanel()
        {
            Items = new RibbonCollection<RibbonItem>(i => { i.Owner = this; Owner?.Owner?.Rebuild(); });
        }

        public string Text { get; set; }

        public Color Color { get; set; }

        public RibbonCollection<RibbonItem> Items { get; private set; }

        /// <summary>
        /// The group: items top-down in columns, a new column when the next does not fit, and the
        /// caption below.
        /// </summary>
        internal Control Build(ToolTip tip, Font font)
        {
            Panel box = new Panel();
            if (!Color.IsEmpty) box.BackColor = Color;
            int x = 2, y = 0, column = 0;
            foreach (RibbonItem item in Items)
            {
                Control c = item.CreateHost(tip, font);
                if (y > 0 && y + c.Height > ColumnHeight)
                {
                    x += column + 2;
                    y = 0;
                    column = 0;
                }
                c.Location = new Point(x, y);
                y += c.Height;
                column = Math.Max(column, c.Width);
                box.Controls.Add(c);
            }
            Label caption = new Label();
            caption.Text = Text;
            caption.TextAlign = ContentAlignment.MiddleCenter;
            caption.Bounds = new Rectangle(0, ColumnHeight, Math.Max(x + column + 2, TextRenderer.MeasureText(Text ?? "", font).Width + 8), 17);
            box.Controls.Add(caption);
            box.BorderStyle = BorderStyle.FixedSingle;
            box.Size = new Size(caption.Width + 2, ColumnHeight + 19);
            return box;
        }
    }

    /// <summary>
    /// The menu under the orb; with the orb hidden it is never opened.
    /// </summary>
    public class RibbonOrbDropDown : Control
    {
        public int BorderRoundness { get; set; }
    }

    public class RibbonQuickAccessToolbar : RibbonItem
    {
    }
}
