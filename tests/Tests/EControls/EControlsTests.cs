/*
 * Tests three `EControls` controls: the `EFormMDI` tab host, `CollapsiblePanel` with its
 * `PanelTerm` sections, and the `ComboListEdit` popup list. Small subclasses expose protected
 * mouse and paint handlers. The tests feed those handlers synthetic events at coordinates worked
 * out from measured text sizes. `NewHost` builds a 600×300 host with three forms named A, B and C;
 * the last one added is current.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using EControls;
using Xunit;

namespace Tests.EControls
{
    public class EControlsTests
    {
        class Doc : Form
        {
            /// <summary>
            /// `host.GetProperty("Current_Name")` reads this property from the current form, so it
            /// returns the form's caption.
            /// </summary>
            public string Current_Name { get { return Text; } }
        }

        /// <summary>
        /// The public wrappers let the tests call the host's protected mouse and draw methods
        /// directly.
        /// </summary>
        class Host : EFormMDI
        {
            public void Move(int x, int y) { OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, x, y, 0)); }
            public void Down(int x, int y) { OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0)); }
            public void Click(int x, int y) { OnMouseClick(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0)); }
            public void Paint(Graphics g) { Draw(g); }
        }

        static Host NewHost(out Doc[] docs)
        {
            var host = new Host { Size = new Size(600, 300) };
            docs = new[] { new Doc { Text = "A" }, new Doc { Text = "B" }, new Doc { Text = "C" } };
            foreach (var d in docs) host.AddForm(d);
            return host;
        }

        [Fact]
        public void TabHostHostsSwitchesAndClosesForms()
        {
            var host = NewHost(out var d);
            Assert.Same(d[2], host.CurrentForm);
            // A hosted form becomes a borderless child form rather than a top-level window.
            Assert.False(d[0].TopLevel);
            Assert.Equal(FormBorderStyle.None, d[0].FormBorderStyle);
            Assert.Equal("C", host.GetProperty("Current_Name"));
            // Asking for a property the form lacks gives null rather than an exception.
            Assert.Null(host.GetProperty("Nothing"));

            // adding a hosted form again only switches to it
            host.AddForm(d[0]);
            Assert.Same(d[0], host.CurrentForm);

            // closing the current tab selects the one that slides into its place
            d[0].Close();
            // Closing A, the first tab, moves B into position 0, and B becomes current.
            Assert.Same(d[1], host.CurrentForm);
            // closing the last tab selects the previous one
            host.AddForm(d[2]);
            d[2].Close();
            Assert.Same(d[1], host.CurrentForm);
            d[1].Close();
            // With no forms left, both the current form and its property read null.
            Assert.Null(host.CurrentForm);
            Assert.Null(host.GetProperty("Current_Name"));
        }

        [Fact]
        public void TabStripClicksSelectAndClose()
        {
            var host = NewHost(out var d);
            float w, h;
            using (var g = host.CreateGraphics())
            {
                // A tab is as wide as its text in 12-point SimSun plus 10 pixels; one letter
                // stands in for the single-letter captions.
                w = g.MeasureString("A", new Font("宋体", 12)).Width + 10;
                h = g.MeasureString("A", new Font("宋体", 12)).Height;
            }
            // a press in the middle of the first tab makes it current
            host.Move(5, 5);
            host.Down(5, 5);
            Assert.Same(d[0], host.CurrentForm);

            // press and release on the first tab's close box close it
            int right = (int)w - 8;
            // The height is measured up from the top of the first child control, which places the
            // point in the tab strip above the content.
            int y = host.Controls[0].Top - (int)(h * 0.7f);
            host.Move(right - 3, y);
            host.Down(right - 3, y);
            // A press and a click on the close box both reach the host, as a full click would.
            host.Click(right - 3, y);
            Assert.True(d[0].IsDisposed);
            // After the first tab closes, its neighbour B becomes current.
            Assert.Same(d[1], host.CurrentForm);
        }

        [Fact]
        public void DisposingOneTabHostLeavesTheOthersPainting()
        {
            var first = NewHost(out _);
            var second = NewHost(out _);
            first.Dispose();
            using (var bmp = new Bitmap(600, 40))
            using (var g = Graphics.FromImage(bmp))
                second.Paint(g);
        }

        [Fact]
        public void CollapsiblePanelStacksAndFoldsSections()
        {
            var panel = new CollapsiblePanel { Size = new Size(200, 500) };
            // `true` starts the section open: 100 pixels of content plus 26 gives 126.
            panel.Add(new Label { Height = 100 }, "open", true);
            // `false` starts the section folded, leaving only its 25-pixel header.
            panel.Add(new Label { Height = 100 }, null, ContentAlignment.MiddleLeft, TextImageRelation.ImageBeforeText, "folded", false);
            var inner = panel.Controls[0];
            var open = (PanelTerm)inner.Controls[0];
            var folded = (PanelTerm)inner.Controls[1];
            Assert.Equal(126, open.Height);
            Assert.Equal(25, folded.Height);
            // The inner panel adds 6 pixels after every section, open or folded.
            Assert.Equal(126 + 6 + 25 + 6, inner.Height);

            // `Fold` true means open here: setting it false shrinks a section to its 25-pixel
            // header.
            open.Fold = false;
            folded.Fold = true;
            Assert.Equal(25, open.Height);
            Assert.Equal(126, folded.Height);
            Assert.Equal(25 + 6 + 126 + 6, inner.Height);
            Assert.False(open.Fold);
        }

        [Fact]
        public void DesignerSectionsTakeHeightCaptionAndControl()
        {
            // as BasePlate's form designer builds its left panel
            var panel = new CollapsiblePanel { Size = new Size(195, 527) };
            var catalog = new PanelTerm();
            var props = new PanelTerm();
            ((System.ComponentModel.ISupportInitialize)panel).BeginInit();
            panel.Items.AddRange(new[] { catalog, props });
            catalog.PanelHeight = 180;
            catalog.Text = "目录";
            props.PanelHeight = 150;
            ((System.ComponentModel.ISupportInitialize)panel).EndInit();
            var tree = new TreeView();
            catalog.AddControl(tree);
            // A third section is added folded (`false`), adding 25 plus 6 to the height.
            panel.Items.AddItemControl(new UserControl { Height = 40 }, "LeftPanel", false, null);

            var inner = panel.Controls[0];
            Assert.Equal(3, inner.Controls.Count);
            Assert.Same(catalog, tree.Parent);
            // `AddControl` puts the tree inside the catalog section and gives it the section's
            // 180-pixel panel height.
            Assert.Equal(180, tree.Height);
            Assert.Equal("目录", catalog.Text);
            Assert.Equal(206, catalog.Height);
            // The catalog is 180 + 26 = 206 pixels tall and the properties section is 150 + 26 =
            // 176.
            Assert.Equal(206 + 6 + 176 + 6 + 25 + 6, inner.Height);
            catalog.Fold = false;
            Assert.Equal(25 + 6 + 176 + 6 + 25 + 6, inner.Height);
            catalog.Fold = true;
            // Reopening the catalog restores the same 206 pixels.
            Assert.Equal(206, catalog.Height);
        }

        class List : ComboListEdit
        {
            /// <summary>
            /// A press and release at x = 2 in one call, the way a click on a row arrives.
            /// </summary>
            public void Press(int y) { OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, 2, y, 0)); OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, 2, y, 0)); }
        }

        [Fact]
        public void PopupListReportsAnotherPickedRow()
        {
            var list = new List();
            var got = new List<object[]>();
            // The handler receives the column and row passed to `SetData` along with the picked
            // value.
            list.VelueSelect += (c, r, v) => got.Add(new[] { c, r, v });
            object[] items = { "HPB300", "HRB400", "HRB500" };
            list.SetData(items, 3, 7, items[1]);
            float h;
            // Row k spans k·h to (k+1)·h, so y = (k + 0.5)·h is the middle of row k.
            using (var g = list.CreateGraphics()) h = g.MeasureString("A", list.Font).Height;

            // releasing on the row already chosen reports nothing and hides the list
            list.Press((int)(h * 1.5));
            Assert.Empty(got);
            Assert.False(list.Visible);

            // Row 2 is not the chosen row, so the event fires with 3, 7 and HRB500.
            list.Press((int)(h * 2.5));
            Assert.Single(got);
            Assert.Equal(new object[] { 3, 7, "HRB500" }, got[0]);

            // a value the list does not hold leaves the first row to be picked too
            list.SetData(items, 3, 7, items[0]);
            list.SetData(items, 3, 7, "HRB335");
            list.Press((int)(h * 0.5));
            Assert.Equal(new object[] { 3, 7, "HPB300" }, got[1]);
        }
    }
}
