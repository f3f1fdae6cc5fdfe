/*
 * Drives the wall panel of EForm through a Bench that each test builds and disposes: the Bench
 * opens a form and a new drawing, fixes the view so world points map onto whole pixels, and fills
 * the panel's property object with a known wall. Tests then change a setting, press a panel
 * button, click or type on the canvas, and check either the entities in D.EntityS or the rows that
 * Book reads from the collection's pipe. Done and Escape wait for the command thread to stop
 * before any assertion reads results. The WinForms collection keeps these tests from running in
 * parallel with others in it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using BasePlate;
using EControls;
using Grand;
using Snow;
using Xunit;
using static Tests.BasePlate.Ui;

namespace Tests.BasePlate
{
    /// <summary>
    /// The wall jobs of EForm's 墙钢筋图 panel, behind the licence gate: a new drawing's tab, the
    /// panel's settings and buttons, clicks and typed input on the canvas.
    /// </summary>
    [Collection("WinForms")]
    public class WallTests
    {
        /// <summary>An EForm with a new drawing open and its wall panel set for a 200 wide, 3000 high wall.</summary>
        sealed class Bench : IDisposable
        {
            /// <summary>
            /// Owned by the Bench and disposed in Dispose, which each test's using block reaches
            /// even when an assertion fails.
            /// </summary>
            public readonly EForm Form;
            /// <summary>
            /// The canvas of the new drawing's tab; every click, key and Pick goes here.
            /// </summary>
            public readonly SnowDraw D;
            public readonly WallGrapControl Panel;
            /// <summary>
            /// The grid's SelectedObject itself, so values set on it are what the panel's buttons
            /// see when a test presses them.
            /// </summary>
            public readonly WallGrapControl.WallProperty P;

            public Bench()
            {
                Form = Ui.Form();
                D = ShellTests.NewDrawing(Form);
                // 10 units a pixel about (1500, 0) (moved half a pixel on odd sizes), so clicks land on whole tens.
                var c = D.ClientRectangle;
                // For an 800 × 600 client area, x = 1500, y = 0, w = (8000 - 100) / 2 = 3950 and h
                // = 2950, so the box shown runs from (-2450, -2950) to (5450, 2950).
                double x = 1500 + c.Width % 2 * 5, y = c.Height % 2 * 5, w = (10 * c.Width - 100) / 2.0, h = (10 * c.Height - 100) / 2.0;
                D.Show(new Point3d(x - w, y - h, 0), new Point3d(x + w, y + h, 0));
                // Single throws if the form holds no WallGrapControl or more than one, so a
                // changed layout fails here rather than in a test.
                Panel = Find<WallGrapControl>(Form).Single();
                P = (WallGrapControl.WallProperty)Find<PropertyGrid>(Panel).Single().SelectedObject;
                // Each test's expected numbers rest on these values; WG, LaGou and DaJie start
                // empty and a test sets them before drawing when it needs them.
                P.Name = "Q1";
                P.Width = 200;
                P.Height = 3000;
                P.BF = 50;
                P.BF2 = 25;
                P.JBJJ = "B12@200";
                P.WG = "";
                P.Fang = WallGrapControl.WallProperty_WanGou.对向;
                P.LaGou = "";
                P.DaJie = "";
            }

            public void Button(string text)
            {
                // Single on the text throws if two of the panel's buttons share it; Pump lets the
                // click's handler run before the caller clicks on the canvas.
                Find<Button>(Panel).Single(b => b.Text == text).PerformClick();
                Pump();
            }

            /// <summary>水平筋 through the clicked points; Escape ends the tool.</summary>
            public WallGrap Wall(params double[] xy)
            {
                Button("水平筋");
                // xy holds x, y pairs, so its length must be even.
                for (int i = 0; i < xy.Length; i += 2)
                    Click(xy[i], xy[i + 1]);
                // Escape waits for the command to finish, so the wall is in EntityS by the next
                // line; Last is taken as the wall just drawn when a test draws several in turn.
                Escape();
                return D.EntityS.OfType<WallGrap>().Last();
            }

            /// <summary>
            /// Ui.Click waits for a prompt before sending the move, press and release, so a click
            /// is never sent before the tool asks for it.
            /// </summary>
            public void Click(double x, double y, MouseButtons b = MouseButtons.Left) => Ui.Click(D, x, y, b);

            /// <summary>Ends a selection with the right button, or a point prompt with Escape; waits for the tool to end.</summary>
            public void Done()
            {
                // Goes through Ui.Click, so a right press and release both reach the canvas at
                // world (0, 0).
                Click(0, 0, MouseButtons.Right);
                Idle();
            }

            public void Escape()
            {
                // The key is sent only once a tool is prompting; sent earlier it would reach the
                // canvas before the command is ready for it.
                Ui.Prompt(D);
                Key(D, Keys.Escape);
                Idle();
            }

            void Idle()
            {
                // Waits for Command_Thread to end, then pumps so the UI work the command queued is
                // done before results are read.
                Ui.Idle(D);
                Pump();
            }

            public void Dispose()
            {
                Form.Dispose();
            }
        }

        /// <summary>
        /// Every control under c, as Tests.DataTables.ModalReplies.All lists them, filtered by
        /// type; used on the panel and on dialogs alike.
        /// </summary>
        static IEnumerable<T> Find<T>(Control c) => Tests.DataTables.ModalReplies.All(c).OfType<T>();

        static void Bar(SteelLine s, double x1, double y1, double x2, double y2, int sl, string spec)
        {
            // The count comes before the spec: 16 and "B12" must print as "16B12".
            Assert.Equal(sl + spec, s.JBZJ.ToString());
            // Start and end are compared in order, so a bar drawn the other way fails; the message
            // shows the actual ends.
            Assert.True((s.StartPoint - new Point2d(x1, y1)).Length() < 1e-6 && (s.EndPoint - new Point2d(x2, y2)).Length() < 1e-6,
                s.StartPoint.X + "," + s.StartPoint.Y + " " + s.EndPoint.X + "," + s.EndPoint.Y);
        }

        [Fact]
        public void HorizontalBarsFromTwoPoints()
        {
            using (var b = new Bench())
            {
                b.P.WG = "150";
                var w = b.Wall(0, 0, 3000, 0);
                Assert.Equal("Q1", w.Name);
                Assert.Equal(2, w.SteelLineCount);
                // 50 in from each end, 20 in from each face, three text heights (100) out; (3000 - 100) / 200 gives 16 bars.
                Bar(w.PickSteelLine(0), 50, 380, 2950, 380, 16, "B12");
                Bar(w.PickSteelLine(1), 50, -380, 2950, -380, 16, "B12");
                // Dashes in LEnd's text are dropped before comparing.
                Assert.Equal("90~150", w.PickSteelLine(0).LEnd.ToString().Replace("-", ""));
            }
        }

        [Fact]
        public void WallsAreNumberedOnFromTheMiddleField()
        {
            using (var b = new Bench())
            {
                b.P.Name = "3-12-5";
                Assert.Equal("12", b.Wall(0, 0, 3000, 0).Name);
                // The second wall takes the next number, so the number advances once per wall
                // drawn.
                Assert.Equal("13", b.Wall(0, 1000, 3000, 1000).Name);
            }
        }

        [Fact]
        public void HorizontalBarsFromFourPointsLapInAU()
        {
            using (var b = new Bench())
            {
                b.P.Fang = WallGrapControl.WallProperty_WanGou.U型;
                var w = b.Wall(0, 0, 300, 0, 1700, 0, 2000, 0);
                Assert.Equal(WallGrapControl.WallProperty_WanGou.U型, b.P.Fang);
                // Each face bar turns across the wall (200 - 2 × 25) at one end and runs back 300.
                Bar(w.PickSteelLine(0), 25, 380, 1675, 380, 16, "B12");
                // The second face bar runs the other way, from 1975 back to 325, so its turn is at
                // its start (LEnd) and the first bar's is at its end.
                Bar(w.PickSteelLine(1), 1975, -380, 325, -380, 16, "B12");
                Assert.Null(w.PickSteelLine(0).REnd);
                // 150 is the turn across the wall: 200 - 2 × 25.
                Assert.Equal(150, w.PickSteelLine(1).LEnd.Hook[0].Min);
                // The range allows the 300 run back to come out just under 300.
                Assert.InRange(w.PickSteelLine(1).LEnd.Hook[1].Min, 299, 300);
            }
        }

        [Fact]
        public void FourPointsTooCloseLeaveTheBarsStraight()
        {
            using (var b = new Bench())
            {
                b.P.Fang = WallGrapControl.WallProperty_WanGou.U型;
                // The first pair is only 30 apart, so the bars are laid as from two points: 50 in
                // from 0 and from 2000.
                var w = b.Wall(0, 0, 30, 0, 1700, 0, 2000, 0);
                Bar(w.PickSteelLine(0), 50, 380, 1950, 380, 16, "B12");
                Assert.Null(w.PickSteelLine(0).LEnd);
            }
        }

        [Fact]
        public void VerticalBarsTakeSpecRowsAndStart()
        {
            using (var b = new Bench())
            {
                b.P.LijinJB = "B14@200 2/2";
                b.P.LiQB = 50;
                b.Button("画立筋");
                b.Click(0, 0);
                b.Click(1000, 0);
                b.Escape();
                // Two clicks give one WallGrapPoint, which ends at the second click.
                var p = Assert.Single(b.D.EntityS.OfType<WallGrapPoint>());
                Assert.Equal("B14@200", p.JBZJ);
                // The rows (2) come from "2/2" in the spec and QB from LiQB.
                Assert.Equal(2u, p.PAI);
                Assert.Equal(50u, p.QB);
                Assert.Equal(new Point2d(1000, 0), p.EndPoint);
            }
        }

        [Fact]
        public void CollectionListsEachWallsBarsAndTies()
        {
            using (var b = new Bench())
            {
                b.P.WG = "150";
                b.P.LaGou = "A6@600";
                Assert.Equal("A6@600", b.P.LaGou);
                b.Wall(0, 0, 3000, 0);
                // Vertical bars from 1000 to 3400: 2000 of them lie in the wall.
                b.Button("画立筋");
                b.Click(1000, 0);
                // The vertical bars run past the wall's end at 3000.
                b.Click(3400, 0);
                b.Escape();
                // The first object Book receives is skipped; the rest are Hashtables, one per row.
                var rows = Book(() =>
                {
                    b.Button("墙筋采集");
                    // The window from (-450, -1900) to (3450, 1900) takes in the wall and both
                    // bars drawn 380 out.
                    b.Click(-450, -1900);
                    b.Click(3450, 1900);
                    b.Done();
                }).Skip(1).Cast<Hashtable>().ToList();
                // One row for the horizontal bars and one for the ties.
                Assert.Equal(2, rows.Count);
                // The two faces' bars merge: 2 × 16 of 2900 with a 150 leg at each end.
                Assert.Equal("Q1", rows[0]["BH"]);
                Assert.Equal("32", rows[0]["SL"]);
                Assert.Equal(new[] { "2900" }, (string[])rows[0]["CD"]);
                // Ties: 2000 / 600 → 5 along, 2900 / 600 → 6 up; 200 - 2 × 20 across.
                Assert.Equal("30", rows[1]["SL"]);
                // 5 × 6 = 30 ties, each 200 - 40 = 160 long.
                Assert.Equal(new[] { "160" }, (string[])rows[1]["CD"]);
            }
        }

        [Fact]
        public void CollectionOrdersWallsByName()
        {
            using (var b = new Bench())
            {
                // Drawn out of order; the expected Q1, Q2, Q4, Q10 sorts the numbers by value,
                // where plain string order would put Q10 before Q2.
                foreach (var n in new[] { "Q4", "Q10", "Q2", "Q1" })
                {
                    b.P.Name = n;
                    b.Wall(0, 0, 3000, 0);
                }
                var rows = Book(() =>
                {
                    b.Button("墙筋采集");
                    b.Click(-450, -1900);
                    b.Click(3450, 1900);
                    b.Done();
                }).Skip(1).Cast<Hashtable>().ToList();
                Assert.Equal(new[] { "Q1", "Q2", "Q4", "Q10" }, rows.Select(r => (string)r["BH"]));
            }
        }

        [Fact]
        public void DeletePicksOneHorizontalBar()
        {
            using (var b = new Bench())
            {
                var w = b.Wall(0, 0, 3000, 0);
                b.Button("删除水平筋");
                // The click lands on the lower face bar at y = -380, so the bar left is the upper
                // one at 380.
                b.Click(1500, -380);
                b.Done();
                Assert.Equal(1, w.SteelLineCount);
                Assert.Equal(380, w.PickSteelLine(0).StartPoint.Y, 6);
            }
        }

        [Fact]
        public void MatchCopiesAPanelValueToPickedWalls()
        {
            using (var b = new Bench())
            {
                var w = b.Wall(0, 0, 3000, 0);
                // Set after the wall is drawn, so the wall keeps 200 until the match copies the
                // value.
                b.P.Width = 300;
                var grid = Find<PropertyGrid>(b.Panel).Single();
                // The row 墙宽 is picked: Mono's grid builds its rows from its root entry (GridItems stays empty there).
                var flags = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
                var root = (GridItem)typeof(PropertyGrid).GetProperty("RootGridItem", flags).GetValue(grid, null);
                var rows = (GridItemCollection)root.GetType().BaseType.GetMethod("GetChildGridItems", flags).Invoke(root, null);
                grid.SelectedGridItem = rows.Cast<GridItem>().Single(i => i.Label == "墙宽");
                // The grid's menu opens over it, as a right click there opens it (Mono's grid shows a menu of its own instead).
                typeof(ContextMenuStrip).GetMethod("SetSourceControl", flags).Invoke(grid.ContextMenuStrip, new object[] { grid });
                grid.ContextMenuStrip.Show(grid, new System.Drawing.Point(20, 20));
                Pump();
                grid.ContextMenuStrip.Items.Cast<ToolStripItem>().Single(i => i.Text == "匹配").PerformClick();
                Pump();
                // The wall is picked at its upper bar.
                b.Click(1500, 380);
                b.Done();
                Assert.Equal(300u, w.Width);
                // The walls have no lap length: its row opens no menu, so no tie takes its value.
                b.P.DaJie = "400";
                grid.SelectedGridItem = rows.Cast<GridItem>().Single(i => i.Label == "搭接长度");
                grid.ContextMenuStrip.Show(grid, new System.Drawing.Point(20, 20));
                Pump();
                // Not visible: the menu did not open for this row.
                Assert.False(grid.ContextMenuStrip.Visible);
            }
        }

        [Fact]
        public void ModifySetsCountAndSpecOfHorizontalBars()
        {
            using (var b = new Bench())
            {
                var w = b.Wall(0, 0, 3000, 0);
                // Set before the button is pressed, because the dialog is modal and the test's
                // thread can't act until its timer answers it.
                OnDialog(f =>
                {
                    Find<TextBox>(f).Single(x => x.Name == "水平筋根数").Text = "10";
                    Find<TextBox>(f).Single(x => x.Name == "水平筋钢筋").Text = "B14";
                    Find<Button>(f).Single(x => x.Text == "确定").PerformClick();
                });
                b.Button("改钢筋");
                // One picked bar changes both faces, as the next two checks show.
                b.Click(1500, 380);
                b.Done();
                Bar(w.PickSteelLine(0), 50, 380, 2950, 380, 10, "B14");
                Bar(w.PickSteelLine(1), 50, -380, 2950, -380, 10, "B14");
            }
        }
    }
}
