/*
 * Drives the rebar tools of the main window end to end. Most tests open an EForm with Ui.Form, add
 * a drawing tab through ShellTests.NewDrawing and write a spec or end into the free-draw panel's
 * setup. They then start a tool, either with one of the panel's buttons or with a tool command.
 * Next they feed the canvas clicks, typed text and Done/Idle steps and read back the SteelLine or
 * SpecialLine entities left in the drawing. Panel, Setup and Press all reach the same
 * FreeDrawControl, and the setup values are written before Press starts the tool that uses them.
 * The last two tests need no window: one saves and reopens a project file, the other parses spec
 * strings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using BasePlate;
using Grand;
using Snow;
using Xunit;
using static Tests.BasePlate.ShellTests;

namespace Tests.BasePlate
{
    /// <summary>The rebar lines and the tools that draw, convert, cut and edit them, behind the gate.</summary>
    [Collection("WinForms")]
    public class RebarTests
    {
        /// <summary>
        /// Finds the first FreeDrawControl among the controls that ModalReplies.All lists for c. It
        /// returns null when there is none (FirstOrDefault).
        /// </summary>
        static FreeDrawControl Panel(Control c)
        {
            return Tests.DataTables.ModalReplies.All(c).OfType<FreeDrawControl>().FirstOrDefault();
        }

        /// <summary>
        /// Reads the panel's member named Setup; the tests write specs, ends and covers straight
        /// into the object it returns.
        /// </summary>
        static FreeDrawSetup Setup(EForm f)
        {
            return (FreeDrawSetup)Ui.Get(Panel(f), "Setup");
        }

        /// <summary>
        /// Clicks the panel's button of that name, then pumps messages so the tool it starts is in
        /// place before the test's first click.
        /// </summary>
        static void Press(EForm f, string button)
        {
            ((Button)Ui.Get(Panel(f), button)).PerformClick();
            Ui.Pump();
        }

        /// <summary>A tab showing the box from (-1000,-1000) to (21000,5000).</summary>
        static SnowDraw Drawing(EForm f)
        {
            var d = NewDrawing(f);
            // Every world point the tests click, from x = 0 to 20000 and y = -500 to 2500, falls
            // inside this view.
            Ui.View(d, -1000, -3000, 21000, 5000);
            return d;
        }

        static void Near(double expected, double actual, double tol = 30)
        {
            // A point placed by a click is only as exact as a pixel at this view, so lengths are
            // checked within a tolerance, 30 drawing units by default.
            Assert.True(Math.Abs(expected - actual) <= tol, "expected " + expected + " got " + actual);
        }

        static SteelLine Bar(SnowDraw d, string spec, double x1, double x2, double y = 0)
        {
            // Builds a straight bar at height y from the spec text, without any tool, so a test
            // can start from a known bar.
            var s = new SteelLine(new SL_2JB_2ZJ_JJ(spec).SL_2JB_2ZJ, new Point2d(x1, y), new Point2d(x2, y), 0.5);
            d.AddEntity(s);
            return s;
        }

        [Fact]
        public void RebarLineIsCountedFromItsRangeJointedAtTheStockLengthAndNumbered()
        {
            using (var f = Ui.Form())
            {
                var d = Drawing(f);
                var s = Setup(f);
                // The spec gives a spacing but no count, so the count must come from the range
                // picked after the bar.
                s.JJB = "B14@200";
                // A 150 end on the left; its length at diameter 14 shortens the first stock piece
                // below.
                s.LWG = SteelEnd.NewEnd("150");
                Press(f, "OK_Button");
                Ui.Click(d, 0, 0);
                Ui.Click(d, 20000, 0);
                // No count in the spec: the range across the bar gives it, less the start
                // distance at both sides (2000 - 2 × 50 at 200 gives 11 bars).
                Ui.Click(d, 5000, -500);
                Ui.Click(d, 5000, 1500);
                Ui.Idle(d);
                var bar = Assert.Single(Ui.All<SteelLine>(d));
                Assert.Equal(11, bar.SL);
                Assert.Equal("11B14@200", bar.JBZJString + bar.BZstring);
                Assert.Equal("1", bar.NumString);
                // Stock 9000: pieces of 9000 (the first less its hook) joined twice along 20000.
                Assert.Equal(2, bar.JeTouCount);
                // Each joint's X reads as the length from the joint before (or from the bar's
                // start). The first piece loses the hook's length, and the next joint follows a
                // full 9000 after it.
                Near(9000 - bar.LEnd.Length(14), bar.GetJeTou(0).X);
                Near(9000, bar.GetJeTou(1).X);

                // A spec typed at the first point sets the count; the next number follows.
                Press(f, "OK_Button");
                // Typed at the first point, this spec replaces the setup's B14@200 for this bar.
                Ui.Type(d, "3B12");
                Ui.Click(d, 0, 2000);
                Ui.Click(d, 5000, 2000);
                Ui.Idle(d);
                var second = Ui.All<SteelLine>(d)[1];
                Assert.Equal("3B12", second.JBZJString);
                Assert.Equal("2", second.NumString);
                // 5000 is shorter than the 9000 stock length, so this bar gets no joint.
                Assert.Equal(0, second.JeTouCount);
            }
        }

        [Fact]
        public void SpecWithNeitherCountNorSpacingIsRefused()
        {
            using (var f = Ui.Form())
            {
                var d = Drawing(f);
                Setup(f).JJB = "B14";
                string shown = null;
                // The handler is registered before Press, whose message it records and closes.
                Ui.OnDialog(m => { shown = Ui.Texts(m); m.Close(); });
                Press(f, "OK_Button");
                Assert.NotNull(shown);
                // The canvas still holds the plain ToolBase, so no drawing tool was started for
                // the refused spec.
                Assert.Equal(typeof(ToolBase), d.tool.GetType());
            }
        }

        [Fact]
        public void LocalLayoutRunsBarsBetweenTwoBoundaries()
        {
            using (var f = Ui.Form())
            {
                var d = Drawing(f);
                // The two boundaries: an upright line at x = 0 and a slanted one from (2000,0) to
                // (2500,3000).
                d.AddEntity(new AcLine2D(new Point2d(0, 0), new Point2d(0, 3000)));
                d.AddEntity(new AcLine2D(new Point2d(2000, 0), new Point2d(2500, 3000)));
                Setup(f).JJB = "B14@200";
                Press(f, "button1");
                // Both clicks lie on the boundaries: at y = 1500 the slanted line is at x = 2000 +
                // 500 × 1500 / 3000 = 2250.
                Ui.Click(d, 0, 1000);
                Ui.Click(d, 2250, 1500);
                Ui.Done(d);
                // The range from y = 500 to 2500 sets where the bars run, and so how many there
                // are.
                Ui.Click(d, 1000, 500);
                Ui.Click(d, 1000, 2500);
                Ui.Idle(d);
                var layout = Assert.Single(Ui.All<SpecialLine>(d));
                var bars = layout.Bars();
                // 2000 less 2 × 50 at 200: 11 bars, from the slanted boundary to the upright one.
                Assert.Equal(11, bars.Count);
                // The first bar lies at y = 500 + 50 = 550, where the slanted boundary stands at
                // 2000 + 500 × 550 / 3000 ≈ 2091.7. The last bar lies at 2500 − 50 = 2450.
                Near(2000 + 500 * 550 / 3000.0, bars[0].Vector().Length());
                Near(2000 + 500 * 2450 / 3000.0, bars[10].Vector().Length());
                Assert.Equal("1", layout.NumString);
            }
        }

        [Fact]
        public void DrawnLinesBecomeOneRebarLineOfTheirCount()
        {
            using (var f = Ui.Form())
            {
                var d = Drawing(f);
                for (int i = 0; i < 3; i++)
                    d.AddEntity(new AcLine2D(new Point2d(0, i * 200), new Point2d(3000, i * 200)));
                var s = Setup(f);
                s.JJB = "C16@200";
                // A cover of 25 at each end trims the bar to run from 25 to 2975 on the 3000-long
                // lines.
                s.SBaoHu = s.EBaoHu = 25;
                Press(f, "button2");
                for (int i = 0; i < 3; i++)
                    Ui.Click(d, 1500, i * 200);
                Ui.Done(d);
                Ui.Idle(d);
                var bar = Assert.Single(Ui.All<SteelLine>(d));
                // The count comes from the number of picked lines; the spacing in the setup does
                // not show in this part of the spec.
                Assert.Equal("3C16", bar.JBZJString);
                Near(25, bar.StartPoint.X);
                Near(2975, bar.EndPoint.X);
                // The one bar takes the middle line's height, y = 200.
                Near(200, bar.StartPoint.Y);
                Assert.Equal(3000u, bar.CustomLen_1);
            }
        }

        [Fact]
        public void DrawnLinesRunningEitherWayBecomeOneRebarLine()
        {
            using (var f = Ui.Form())
            {
                var d = Drawing(f);
                d.AddEntity(new AcLine2D(new Point2d(0, 0), new Point2d(3000, 0)));
                // The middle line runs from right to left; it must still merge with the other two
                // into one bar.
                d.AddEntity(new AcLine2D(new Point2d(3000, 200), new Point2d(0, 200)));
                d.AddEntity(new AcLine2D(new Point2d(0, 400), new Point2d(3000, 400)));
                Setup(f).JJB = "C16@200";
                Press(f, "button2");
                for (int i = 0; i < 3; i++)
                    Ui.Click(d, 1500, i * 200);
                Ui.Done(d);
                Ui.Idle(d);
                Assert.Equal("3C16", Assert.Single(Ui.All<SteelLine>(d)).JBZJString);
            }
        }

        [Fact]
        public void SplittingABarSharesItsCountWithAReversedCopy()
        {
            using (var f = Ui.Form())
            {
                var d = Drawing(f);
                var bar = Bar(d, "7B14", 0, 6000);
                bar.LEnd = SteelEnd.NewEnd("150");
                d.Command(SteelLineZhaKaiTool.Draw);
                // The first click picks the bar; the second places the split-off copy 1000 above.
                Ui.Click(d, 3000, 0);
                Ui.Click(d, 3000, 1000);
                Ui.Done(d);
                Ui.Idle(d);
                var bars = Ui.All<SteelLine>(d);
                Assert.Equal(2, bars.Count);
                // The 7 bars are shared as 4 kept on the original and 3 on the copy.
                Assert.Equal(4, bars[0].SL);
                Assert.Equal(3, bars[1].SL);
                Near(6000, bars[1].StartPoint.X);
                Near(1000, bars[1].StartPoint.Y);
                // The copy runs reversed, from x = 6000, so the original's left end now sits on
                // its right.
                Assert.Null(bars[1].LEnd);
                Assert.NotNull(bars[1].REnd);
            }
        }

        [Fact]
        public void StockLengthCuttingPropertyCopyAndBreaking()
        {
            using (var f = Ui.Form())
            {
                var d = Drawing(f);
                var bar = Bar(d, "4B20", 0, 20000);
                var other = Bar(d, "4B20", 0, 20000, 2000);

                // Cutting at the typed stock lengths, welded with an overlap of 10 diameters.
                CuongShanJieTouTool.SetValue(JointType.Danmian, "10*钢筋长");
                d.Command(CuongShanJieTouTool.Draw);
                Ui.Type(d, "6000,9000");
                // The click picks only the bar at y = 0; the bar at y = 2000 keeps no joints.
                Ui.Click(d, 10000, 0);
                Ui.Done(d);
                Ui.Idle(d);
                // Pieces of 6000 and 9000 less half the overlap at each joint: 5900, then 8800.
                Assert.Equal(2, bar.JeTouCount);
                Near(5900, bar.GetJeTou(0).X);
                Near(8800, bar.GetJeTou(1).X);
                // With diameter 20, the overlap of 10 diameters gives a joint length of 200.
                Assert.Equal(200, bar.GetJeTou(0).Len);

                // Copying the marked properties onto other bars.
                EntityPiPenTool.SetValue(new List<Tuple<string, string, Type, object>> { Tuple.Create("编号", "NumString", typeof(string), (object)"K7") });
                d.Command(EntityPiPenTool.Draw);
                // The first click takes the source bar and the second takes the target at y =
                // 2000.
                Ui.Click(d, 10000, 0);
                Ui.Click(d, 10000, 2000);
                Ui.Done(d);
                Ui.Done(d);
                Ui.Idle(d);
                Assert.Equal("K7", bar.NumString);
                Assert.Equal("K7", other.NumString);

                // Breaking a bar where it is clicked: each part keeps its own joints.
                d.Command(DaDuanGangJinTool.Draw);
                Ui.Click(d, 10000, 0);
                Ui.Idle(d);
                // The bar at y = 2000 is filtered out, and the parts are ordered from left to
                // right.
                var parts = Ui.All<SteelLine>(d).Where(s => Math.Abs(s.StartPoint.Y) < 1).OrderBy(s => s.StartPoint.X).ToList();
                Assert.Equal(2, parts.Count);
                Near(10000, parts[0].EndPoint.X);
                Near(10000, parts[1].StartPoint.X);
                // The joints lie at 5900 and 14700, one on each side of the break at 10000.
                Assert.Equal(1, parts[0].JeTouCount);
                Assert.Equal(1, parts[1].JeTouCount);
                // The second joint at 14700 now counts from the part's start at 10000.
                Near(5900 + 8800 - 10000, parts[1].GetJeTou(0).X);
            }
        }

        [Fact]
        public void EndsAndJointsAreEditedByTheirGrips()
        {
            using (var f = Ui.Form())
            {
                var d = Drawing(f);
                var bar = Bar(d, "4B14", 0, 20000);
                // The joints are placed at the standard stock length, which gives two of them on
                // this 20000 bar.
                bar.JeTouJiShuan(JointType.Daje, "");
                Assert.Equal(2, bar.JeTouCount);
                // This first pick selects the bar so that its grips show.
                Ui.Pick(d, 10000, 0);
                // Text typed at the end grip sets that end.
                Ui.Pick(d, 20000, 0);
                Ui.Type(d, "200");
                // The typed 200 becomes the minimum hook length of the right end.
                Assert.Equal(200, bar.REnd.Hook.Length(0).Min);
                // A joint grip moves the joint along the bar.
                Ui.Pick(d, 10000, 0);
                Ui.Pick(d, 9000, 0);
                Ui.Pick(d, 8000, 0);
                Near(8000, bar.GetJeTou(0).X, 30);
                // The second joint's X shrinks by the amount the first one moved, since it is
                // counted from the first joint.
                Near(18000 - 8000, bar.GetJeTou(1).X, 30);
            }
        }

        [Fact]
        public void SelectionIsSentToAutoCad()
        {
            // The recording CAD host starts empty, so its list holds only what this test sends.
            AutoCAD.Host.Reset();
            // The user's drawing has the program's text style.
            ToCAD.Document.AddTextStyle("Tssdeng");
            using (var f = Ui.Form())
            {
                var d = Drawing(f);
                var bar = Bar(d, "4B14", 0, 6000);
                bar.NumString = "3";
                Ui.Pick(d, 3000, 0);
                // Queued as the answer to the CAD point prompt, so the clicked drawing point (0,0)
                // lands at (1000,1000).
                AutoCAD.Input.Add("1000,1000");
                Ui.Ribbon(f, "一键出CAD");
                Ui.Click(d, 0, 0);
                Ui.Idle(d);
                var cad = AutoCAD.Host.List();
                // The point clicked here lands on the CAD point (a click is good to a pixel).
                var bar2 = System.Text.RegularExpressions.Regex.Match(cad, @"LWPOLYLINE \(([-\d.]+),([-\d.]+)\) \(([-\d.]+),");
                Near(1000, double.Parse(bar2.Groups[1].Value, System.Globalization.CultureInfo.InvariantCulture));
                // The 6000 bar keeps its length in CAD, checked within 0.01.
                Near(6000, double.Parse(bar2.Groups[3].Value, System.Globalization.CultureInfo.InvariantCulture) - double.Parse(bar2.Groups[1].Value, System.Globalization.CultureInfo.InvariantCulture), 0.01);
                Assert.Contains("TEXT \"4B14\"", cad);
                Assert.Contains("TEXT \"3\"", cad);
            }
        }
    
        [Fact]
        public void RebarEntitiesKeepTheirEndsJointsAndLayoutThroughTheProjectFile()
        {
            // One end is given as text and the other as a SteelEnd_1, so both kinds must survive
            // the file.
            var bar = new SteelLine(new SL_2JB_2ZJ_JJ("4B14").SL_2JB_2ZJ, new Point2d(0, 0), new Point2d(20000, 0), 0.5) { NumString = "5", LEnd = SteelEnd.NewEnd("90~150+90~200"), REnd = new SteelEnd_1(300, 90, true) };
            bar.JeTouJiShuan(JointType.Daje, "");
            // A layout with an upright boundary at x = 0, a slanted one from (1000,0) to
            // (1200,2000) and a range at x = 500.
            var layout = new SpecialLine(new JB_2ZJ_JJ("C12/10@150"), new Line2d(new Point2d(0, 0), new Point2d(0, 1)), new Line2d(new Point2d(1000, 0), new Point2d(1200, 2000)), new Point2d(500, 0), new Point2d(500, 2000)) { LinVal = 40, QbLong = 50 };
            var project = new EProject();
            project.AddDrawing("", new Entity[] { bar, layout });
            var path = Temp(".JCS");
            project.SaveFile(path);
            var again = new EProject();
            // The file is read into a new project, so nothing is shared with the saved one.
            again.OpenFile(path);
            var es = again.DrawingS[0].EntityS;
            var b = (SteelLine)es[0];
            Assert.Equal("4B14", b.JBZJString);
            Assert.Equal("5", b.NumString);
            Assert.True(SteelEnd.Identical(bar.LEnd, b.LEnd));
            Assert.Equal(bar.REnd.Length(14), b.REnd.Length(14));
            Assert.Equal(bar.JeTouCount, b.JeTouCount);
            Assert.Equal(bar.GetJeTou(1).X, b.GetJeTou(1).X);
            var l = (SpecialLine)es[1];
            Assert.Equal("C12/10@150", l.JBZJ.ToString());
            // The bar lengths derived from the boundaries are compared after rounding to three
            // decimals.
            Assert.Equal(layout.Bars().Select(x => Math.Round(x.Vector().Length(), 3)), l.Bars().Select(x => Math.Round(x.Vector().Length(), 3)));
        }

        [Fact]
        public void SpecsReadCountGradeDiametersAndSpacing()
        {
            // The spaces around @ are dropped when the spec is read.
            var s = new SL_2JB_2ZJ_JJ("4B14/C12 @ 100");
            Assert.Equal(4u, s.SL);
            Assert.Equal("4B14/C12@100", s.ToString());
            // A grade letter is required; text without one is no spec (count and spacing stay 0).
            Assert.Equal(0f, new SL_2JB_2ZJ_JJ("14@100").ZJ1);
            Assert.Equal("B12@150", new JB_2ZJ_JJ("B12@150").ToString());
            Assert.True(JB_2ZJ_JJ.isJB_2ZJ_JJ(" B12/10@150 "));
            // A spec of this form needs a spacing; a grade and diameter alone are refused.
            Assert.False(JB_2ZJ_JJ.isJB_2ZJ_JJ("B12"));
            var t = "底筋 3B16@200 面筋";
            var c = SL_JB_ZJ_JJ.Create(ref t, "@").Value;
            Assert.Equal(3, c.SL);
            Assert.Equal(200, c.JJ);
            // The spec is cut out of the text and a line break is left in its place.
            Assert.Equal("底筋 \n 面筋", t);
            // A plain string converts straight to a spec without a grade letter.
            JB_ZJ_JJ spacingOnly = "10@200";
            Assert.Equal("10@200", spacingOnly.ToString());
        }
}
}
