/*
 * Drives the slab reinforcement tools end to end on a test canvas. Each test seeds the static
 * MForm.SlabSetting and the host command hook through Open, then starts a tool through an MForm
 * ribbon handler or Canvas.Command. It feeds the tool clicks and right-clicks, lets the canvas
 * idle, and inspects EntityS. Filled builds a 600×400 grid of FaBanLine plate bars, which the cut,
 * extend and convert tests then alter. The settings are static and outlive a test, so Open resets
 * the ones most tests rely on, and the shared collection keeps these tests from running in
 * parallel.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BasePlate;
using Grand;
using Snow;
using Tests.Snow;
using Xunit;

namespace Tests.BasePlate
{
    /// <summary>
    /// The slab tools on a drawing behind the licence gate: a ribbon item's handler runs its tool
    /// on the drawing the host answers "getcaddraw" with (a tool with no item is started as the
    /// handler would start it), and the canvas takes the clicks.
    /// </summary>
    [Collection("BasePlate")]
    public class SlabTests
    {
        /// <summary>
        /// Resets JJB, 起步距, 保护层 and 分布连接 on every call. Other settings such as 支座弯钩, 板中弯钩 or 底筋编号
        /// keep whatever an earlier test set. The Command hook hands this canvas to any tool that
        /// asks for "getcaddraw" and returns null for every other key. Entities are added before
        /// Draw, so the first paint includes them.
        /// </summary>
        static Canvas Open(params Entity[] es)
        {
            var s = MForm.SlabSetting;
            s.JJB = "C10@200";
            s.起步距 = "50";
            s.保护层 = 15;
            s.分布连接 = 150;
            var c = new Canvas();
            SnowAttribute.Command = (k, v) => k == "getcaddraw" ? c : null;
            foreach (var e in es)
                c.AddEntity(e);
            c.Draw();
            return c;
        }

        /// <summary>
        /// Builds an AcLine2D between two points, used for outlines and support faces.
        /// </summary>
        static AcLine2D L(double x1, double y1, double x2, double y2)
        {
            return new AcLine2D(new Point2d(x1, y1), new Point2d(x2, y2));
        }

        /// <summary>Selects by a window over the whole view and ends the selection.</summary>
        static void SelectAll(Canvas c)
        {
            // Window from the upper-left corner to the lower-right; the right-click then ends the
            // selection so the tool moves to its next prompt.
            c.Click(-395, 295);
            c.Click(395, -295);
            c.RightClick();
        }

        static void Near(double x, double y, Point2d p)
        {
            // Checks each axis on its own to 1e-6, and the message shows both points when it
            // fails.
            Assert.True(Math.Abs(p.X - x) < 1e-6 && Math.Abs(p.Y - y) < 1e-6, "expected " + x + "," + y + " got " + p.X + "," + p.Y);
        }

        static List<FaBanLine> Plates(Canvas c, string dir)
        {
            // Keeps the FaBanLines whose layer ends with the given suffix and sorts them by X+Y of
            // the start point. Horizontal rows share a start X, so they come bottom to top;
            // vertical columns share a start Y, so they come left to right.
            return c.EntityS.OfType<FaBanLine>().Where(f => f.Layer.EndsWith(dir)).OrderBy(f => f.StartPoint().Y + f.StartPoint().X).ToList();
        }

        static List<SteelLine> Bars(Canvas c)
        {
            // Sorts by bar count, so bars[0] is always the smaller group; OrderBy is stable, so
            // ties keep drawing order.
            return c.EntityS.OfType<SteelLine>().OrderBy(l => l.SL).ToList();
        }

        /// <summary>板筋 over a 600×400 outline at spacing 100.</summary>
        static Canvas Filled()
        {
            var c = Open();
            // Overrides the C10@200 that Open just set, so the grid spacing is 100.
            MForm.SlabSetting.JJB = "C10@100";
            MForm.ribbonButton66_Click(null, EventArgs.Empty);
            // Four corners in turn, then a right-click to close the outline.
            c.Click(-300, -200);
            c.Click(300, -200);
            c.Click(300, 200);
            c.Click(-300, 200);
            c.RightClick();
            c.Idle();
            return c;
        }

        [Fact]
        public void PlateBarsFillTheOutlineAtTheSpacing()
        {
            using (var c = Filled())
            {
                var xs = Plates(c, "横向");
                var ys = Plates(c, "竖向");
                // Rows from 75 in, 100 apart; ends the cover (15) clear of the edges.
                Assert.Equal(new double[] { -125, -25, 75, 175 }, xs.Select(f => f.StartPoint().Y));
                // Columns: -300+75 = -225, then every 100 up to 275, giving six. Rows: -200+75 =
                // -125 up to 175, giving four. Lengths are 600-2×15 = 570 and 400-2×15 = 370.
                Assert.Equal(new double[] { -225, -125, -25, 75, 175, 275 }, ys.Select(f => f.StartPoint().X));
                Assert.All(xs, f => Assert.Equal(570, f.Length));
                Assert.All(ys, f => Assert.Equal(370, f.Length));
                // The bar spec is the part of JJB before the @.
                Assert.Equal("C10", xs[0].JB.ToString());
            }
        }

        [Fact]
        public void AnOpenOutlineDrawsNoBars()
        {
            using (var c = Open())
            {
                // Only two corners are given, so the outline never closes; EntityS staying empty
                // also shows no preview is left behind.
                MForm.ribbonButton66_Click(null, EventArgs.Empty);
                c.Click(-300, -200);
                c.Click(300, -200);
                c.RightClick();
                c.Idle();
                Assert.Empty(c.EntityS);
            }
        }

        [Fact]
        public void CutLineSplitsTheBarsItCrosses()
        {
            using (var c = Filled())
            {
                // The cut runs from y -250 to 250, outside the outline, so it crosses all four
                // rows at x = 0 and runs parallel to the six columns, which stay whole.
                MForm.ribbonButton64_Click(null, EventArgs.Empty);
                c.Click(0, -250);
                c.Click(0, 250);
                c.Idle();
                // Each row now ends 50 either side of the cut.
                var row = Plates(c, "横向").Where(f => f.StartPoint().Y == -25).OrderBy(f => f.StartPoint().X).ToList();
                // Pieces -285..-50 and 50..285; four rows cut in two gives 8, while the columns
                // stay 6.
                Assert.Equal(new[] { -285.0, 50 }, row.Select(f => f.StartPoint().X));
                Assert.Equal(new[] { -50.0, 285 }, row.Select(f => f.EndPoint().X));
                Assert.Equal(8, Plates(c, "横向").Count);
                Assert.Equal(6, Plates(c, "竖向").Count);
            }
        }

        [Fact]
        public void CutRectangleDividesBarsAtItsEdges()
        {
            using (var c = Filled())
            {
                // The rectangle spans x -100..100 and y -150..150. It covers rows -125, -25 and
                // 75, but not 175.
                c.Command(FaBanCutting.Cutting_Rectang);
                c.Click(-100, -150);
                c.Click(100, 150);
                c.Idle();
                // Each row crosses the rectangle twice: three pieces, 50 short of each edge.
                var row = Plates(c, "横向").Where(f => f.StartPoint().Y == -25).OrderBy(f => f.StartPoint().X).ToList();
                Assert.Equal(new[] { -285.0, -50, 150 }, row.Select(f => f.StartPoint().X));
                Assert.Equal(new[] { -150.0, 50, 285 }, row.Select(f => f.EndPoint().X));
                // Three crossed rows at three pieces each, plus the whole row at 175: 3×3+1 = 10.
                Assert.Equal(10, Plates(c, "横向").Count);
            }
        }

        [Fact]
        public void ExtendLengthensTheEndNearThePick()
        {
            using (var c = Filled())
            {
                // The fence at x = 200 crosses every row nearer its right end, which moves from
                // 285 to 335; the columns keep their 370.
                c.Command(FaBanLineExtendTool.Extend);
                c.Click(200, -250);
                c.Click(200, 250);
                c.Idle();
                Assert.All(Plates(c, "横向"), f => Assert.Equal(335, f.EndPoint().X, 6));
                Assert.All(Plates(c, "竖向"), f => Assert.Equal(370, f.Length));
            }
        }

        [Fact]
        public void ConvertTurnsEachRunOfPlateBarsIntoOneRebarLine()
        {
            using (var c = Filled())
            {
                // Each direction becomes one SteelLine: four rows give SL 4 and six columns give
                // SL 6, and no FaBanLine remains.
                MForm.ribbonButton63_Click(null, EventArgs.Empty);
                SelectAll(c);
                c.Idle();
                Assert.Empty(c.EntityS.OfType<FaBanLine>());
                var bars = Bars(c);
                Assert.Equal(new[] { 4, 6 }, bars.Select(l => l.SL));
                // The row bar sits at y = 25, midway between the outer rows ((-125+175)/2), and
                // keeps the rows' ends at ±285.
                Near(-285, 25, bars[0].StartPoint);
                Near(285, 25, bars[0].EndPoint);
                Assert.Equal(370, bars[1].Length, 6);
            }
        }

        [Fact]
        public void AnchorageBarsGroupPlateLinesWhoseEndsLineUp()
        {
            // The string converts to JB_ZJ through an implicit conversion.
            JB_ZJ c10 = "C10";
            using (var c = Open(new FaBanLine(new Point2d(-300, -100), new Point2d(100, -100), "堵头", c10, null, null),
                new FaBanLine(new Point2d(-300, 0), new Point2d(150, 0), "堵头", c10, null, null),
                new FaBanLine(new Point2d(-300, 100), new Point2d(200, 100), "堵头", c10, null, null),
                new FaBanLine(new Point2d(250, -100), new Point2d(250, 200), "堵头", c10, null, null)))
            {
                // Three horizontal lines start at -300 and end at 100, 150 and 200, so their ends
                // step by 50. The vertical line at x = 250 stands alone and gives the SL 1 bar.
                c.Command(ShenSteelLineTool.FaBanShenChenGangJin);
                SelectAll(c);
                // A second right-click follows the one that ends the selection; the tool is given
                // both before it draws.
                c.RightClick();
                c.Idle();
                var bars = Bars(c);
                Assert.Equal(new[] { 1, 3 }, bars.Select(l => l.SL));
                // Three parallel lines whose ends line up make one tapering bar through the middle.
                Near(-300, 0, bars[1].StartPoint);
                Near(150, 0, bars[1].EndPoint);
                // The custom lengths are the shortest and longest run from x = -300: 100+300 = 400
                // and 200+300 = 500.
                Assert.Equal(new uint[] { 400, 500 }, new[] { bars[1].CustomLen_1, bars[1].CustomLen_2 });
                Assert.Equal("钢筋堵头", bars[1].Layer);
            }
        }

        [Fact]
        public void AnchorageBarsGroupPlateLinesDrawnEitherWay()
        {
            JB_ZJ c10 = "C10";
            // The middle line runs right to left, yet the three still make one bar of three.
            using (var c = Open(new FaBanLine(new Point2d(-300, -100), new Point2d(100, -100), "堵头", c10, null, null),
                new FaBanLine(new Point2d(150, 0), new Point2d(-300, 0), "堵头", c10, null, null),
                new FaBanLine(new Point2d(-300, 100), new Point2d(200, 100), "堵头", c10, null, null)))
            {
                c.Command(ShenSteelLineTool.FaBanShenChenGangJin);
                SelectAll(c);
                c.RightClick();
                c.Idle();
                Assert.Equal(3, Assert.Single(Bars(c)).SL);
            }
        }

        [Fact]
        public void TwoWayBottomBarsTakeTheNumberedSpecs()
        {
            // Cleared first so only the B1 entry is on the list; it holds two specs, C12@150 and
            // C10@100.
            MForm.SlabSetting.底筋编号.Clear();
            MForm.SlabSetting.底筋编号.Add("B1=C12@150 C10@100");
            Utility.Option["板属性", "底筋取整"] = 100;
            using (var c = Open(L(-300, -200, 300, -200), L(300, -200, 300, 200), L(300, 200, -300, 200), L(-300, 200, -300, -200),
                new AcText("B1", new Point3d(0, 0, 0), 20)))
            {
                MForm.ribbonButton62_Click(null, EventArgs.Empty);
                SelectAll(c);
                c.Idle();
                // Put back to 0 before the asserts, so a failing assert still leaves the rounding
                // off for later tests.
                Utility.Option["板属性", "底筋取整"] = 0;
                var bars = Bars(c);
                // x: (400 - 2×50) / 150 gives 3 bars; y: 500 / 100 gives 6; ends 25 inside the
                // unsupported edges, lengths rounded down to the step 100 (550 to 500).
                Assert.Equal(new[] { 3, 6 }, bars.Select(l => l.SL));
                // Substring(1) drops the first character of the spec text, so only the "C12" part
                // is compared.
                Assert.Equal("C12", bars[0].JBZJ.ToString().Substring(1));
                Near(-275, -80, bars[0].StartPoint);
                Near(225, -80, bars[0].EndPoint);
                Near(-120, -175, bars[1].StartPoint);
                Near(-120, 125, bars[1].EndPoint);
                Assert.Equal("底100", bars[1].BZstring);
                Assert.NotEqual("", bars[0].NumString);
                // Both directions of one numbered slab carry the same, non-empty number.
                Assert.Equal(bars[0].NumString, bars[1].NumString);
            }
        }

        [Fact]
        public void OneWayBottomBarsSpanBetweenTheSupports()
        {
            using (var c = Open(L(-300, -150, 300, -150), L(-300, 150, 300, 150)))
            {
                // The supplied function gives "D1" as the number the tool will use.
                PingBanDiJinDanXiangTool.SetValue(MForm.SlabSetting, () => "D1");
                c.Command(PingBanDiJinDanXiangTool.Draw);
                SelectAll(c);
                // Picks the run across the supports, which lie at y ±150.
                c.Click(-250, 0);
                c.Click(250, 0);
                c.Idle();
                var s = Assert.Single(c.EntityS.OfType<SpecialLine>());
                var bars = s.Bars();
                // (500 - 2×50) / 200: 3 bars, each 25 short of both supports.
                Assert.Equal(new[] { -200.0, 0, 200 }, bars.Select(b => Math.Round(b.StartPoint.X, 6)));
                Assert.All(bars, b => Assert.Equal(250, b.Vector().Length(), 6));
                Assert.Equal("D1", s.NumString);
            }
        }

        [Fact]
        public void DistributionLabelSitsMidwayBetweenTheInnerFaces()
        {
            using (var c = Open())
            {
                PingBanFenBuJinTool.SetValue(MForm.SlabSetting, () => "F1");
                c.Command(PingBanFenBuJinTool.Draw);
                // Outer then inner face on the left, outer then inner on the right: the slab
                // runs between the two inner faces, -300..300.
                c.Click(-350, 0);
                c.Click(-300, 0);
                c.Click(350, 0);
                c.Click(300, 0);
                // These two clicks give the extent the distribution bars cover; the two
                // right-clicks end the input.
                c.Click(0, -200);
                c.Click(0, 200);
                c.RightClick();
                c.RightClick();
                c.Idle();
                var f = Assert.Single(c.EntityS.OfType<SteelFenBu>());
                var grips = new List<Grip>();
                f.GetGripPoints(grips);
                // The first grip is the label position, which lands at the midpoint of the inner
                // faces, 0,0.
                Near(0, 0, grips[0].Point.To2d());
                Assert.Equal("F1", f.NumString);
                // A description typed in the property grid keeps each of its lines as count, grade, diameter @ spacing.
                f.Text2 = "4C12 100";
                Assert.Equal("4C12@100", f.Text2);
                f.Text2 = "4C12@100\r\n2C8@200";
                Assert.Equal("4C12@100\r\n2C8@200", f.Text2);
                // One edited on the drawing comes with its grade as the grade's code, and is kept too.
                f.ReceiveInput("4C12@100", 1);
                Assert.Equal("4C12@100", JB.Replace(f.Text2, true));
            }
        }

        [Fact]
        public void SupportTopBarsHookAtTheSupports()
        {
            // Set here and not reset, so later tests inherit "120".
            MForm.SlabSetting.支座弯钩 = "120";
            using (var c = Open(L(-320, -220, 320, -220), L(-320, -200, 320, -200), L(-320, 200, 320, 200), L(-320, 220, 320, 220),
                L(-320, -220, -320, 220), L(-300, -220, -300, 220), L(300, -220, 300, 220), L(320, -220, 320, 220)))
            {
                PingBanShangXiangGaiJinTool.SetValue(MForm.SlabSetting, () => "T1");
                c.Command(PingBanShangXiangGaiJinTool.Draw);
                SelectAll(c);
                c.RightClick();
                c.Idle();
                var bars = Bars(c);
                Assert.Equal(new[] { 3, 4 }, bars.Select(l => l.SL));
                // The cover (15) inside the outer faces, hooks from the support formula.
                Near(-305, 60, bars[0].StartPoint);
                Near(305, 60, bars[0].EndPoint);
                // The SL 4 bar lies along Y and starts at -220+15 = -205.
                Near(100, -205, bars[1].StartPoint);
                Assert.All(bars, l => Assert.EndsWith("120", l.LEnd.ToString()));
                Assert.All(bars, l => Assert.EndsWith("120", l.REnd.ToString()));
            }
        }

        [Fact]
        public void SupportTopBarsTakeEachSpecFromTheLabelAlongThem()
        {
            // The level text lies across the X-direction span, and the one rotated by π/2 lies
            // across the Y span.
            using (var c = Open(L(-320, -220, 320, -220), L(-320, -200, 320, -200), L(-320, 200, 320, 200), L(-320, 220, 320, 220),
                L(-320, -220, -320, 220), L(-300, -220, -300, 220), L(300, -220, 300, 220), L(320, -220, 320, 220),
                new AcText("C12@100", new Point3d(0, -100, 0), 20), new AcText("C8@150", new Point3d(-100, 0, 0), 20) { Angle = Math.PI / 2 }))
            {
                PingBanShangXiangGaiJinTool.SetValue(MForm.SlabSetting, () => "T1");
                c.Command(PingBanShangXiangGaiJinTool.Draw);
                SelectAll(c);
                c.RightClick();
                c.Idle();
                // The level label gives the bars along X, the upright one those along Y.
                Assert.Equal(new[] { "X100", "Y150" }, c.EntityS.OfType<SteelLine>().Select(l => l.BZstring).OrderBy(s => s));
            }
        }

        [Fact]
        public void CoverBarTakesItsLengthFromTheDimensionAndHooksFromTheFormula()
        {
            // For C12 the formula gives 10×12 = 120, which both ends must show.
            MForm.SlabSetting.板中弯钩 = "10*直径";
            using (var c = Open(L(-100, -250, -100, 250), L(100, -250, 100, 250),
                new AcText("C12@150", new Point3d(-60, 100, 0), 20), new AcText("600", new Point3d(-20, 0, 0), 20)))
            {
                MForm.ribbonButton61_Click(null, EventArgs.Empty);
                SelectAll(c);
                c.Click(0, -200);
                c.Click(0, 200);
                c.RightClick();
                c.Idle();
                var bar = Assert.Single(c.EntityS.OfType<SteelLine>());
                // A 600 dimension between the supports is the whole bar; 400 picked / 150: 3 bars.
                Assert.Equal(600, bar.Length, 6);
                Assert.Equal(3, bar.SL);
                Assert.Equal("板面筋150", bar.BZstring);
                Assert.EndsWith("120", bar.LEnd.ToString());
                Assert.EndsWith("120", bar.REnd.ToString());
                // Both texts are taken up by the bar and removed from the drawing.
                Assert.Empty(c.EntityS.OfType<AcText>());
            }
        }

        [Fact]
        public void CoverBarWithoutASpecLabelTakesTheSetSpec()
        {
            using (var c = Open(L(-100, -250, -100, 250), L(100, -250, 100, 250), new AcText("600", new Point3d(-20, 0, 0), 20)))
            {
                MForm.ribbonButton61_Click(null, EventArgs.Empty);
                SelectAll(c);
                c.Click(0, -200);
                c.Click(0, 200);
                c.RightClick();
                c.Idle();
                var bar = Assert.Single(c.EntityS.OfType<SteelLine>());
                // C10@200 from the settings: 400 picked / 200.
                Assert.Equal("板面筋200", bar.BZstring);
                // With no spec label, the bar takes C10@200 from Open; 400/200 gives the spacing
                // text "板面筋200".
                Assert.EndsWith("C10", bar.JBZJ.ToString());
            }
        }
    }
}
