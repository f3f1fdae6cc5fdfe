/*
 * Drives Acad methods against the drawing kept in Host. Each test resets Host, builds a fresh
 * Acad, places entities through ToCAD.Document and queues the user's picks and answers in Input.
 * It then checks the returned values and what ends up in the model space. Collection("CAD") stops
 * xUnit from running these tests alongside others in that collection, since they share Host's
 * static state.
 */
using System;
using System.Linq;
using AutoCAD;
using Publics;
using Xunit;
using Db = Autodesk.AutoCAD.DatabaseServices;

namespace Tests.Publics
{
    /// <summary>Acad's jobs on the AutoCAD stand-in's drawing, answered from its input queue.</summary>
    [Collection("CAD")]
    public class AcadTests
    {
        private readonly Acad acad;

        public AcadTests()
        {
            // Reset before constructing Acad so that nothing drawn or queued by an earlier test
            // leaks into this one.
            Host.Reset();
            acad = new Acad();
        }

        /// <summary>
        /// Strings of every DBText in model space, in the order model space lists them.
        /// </summary>
        private static string[] Texts() => Host.Database.ModelSpace.OfType<Db.DBText>().Select(t => t.TextString).ToArray();

        [Fact]
        public void ConnectsAndMakesTheAnnotationStyle()
        {
            Assert.True(acad.ConnectCAD());
            // After connecting, a text style named after AnnotationColor exists in the active
            // document.
            Assert.Equal(GlobalSetup.AnnotationColor, new Application().ActiveDocument.TextStyles[GlobalSetup.AnnotationColor].Name);
        }

        [Fact]
        public void PicksTextsAndPointsAndFallsBackWhenCancelled()
        {
            var label = ToCAD.Document.AddText("KL1(2) 300x600", new[] { 0.0, 0 }, 250);
            // The label answers the text pick and the point answers the point pick, in queue
            // order.
            Input.Add(label, new[] { 5.0, 6.0 });
            Assert.Equal("KL1(2) 300x600", acad.PickText("选择文字", 3));
            // The pick recolors the chosen text to the color passed in, 3.
            Assert.Equal(3, label.Color);
            // The 2D pick comes back with z = 0.
            Assert.Equal(new[] { 5.0, 6.0, 0 }, acad.ClickSelectPoint("点"));

            // Nothing left to answer: the pick is cancelled and the defaults come back.
            Assert.Equal("", acad.PickText("选择文字"));
            Assert.Equal(7, acad.PromptInputNumber("数量", 7));
            Assert.Equal("C", acad.PromptInputString("等级", "C"));
        }

        [Fact]
        public void MeasuresLengthAndAngleBetweenTwoPicks()
        {
            // Each measurement takes two picks, so four points serve the two calls.
            Input.Add(new[] { 0.0, 0 }, new[] { 300.0, 400 }, new[] { 0.0, 0 }, new[] { 300.0, 400 });
            var oblique = acad.MeasuringLength("起点", true);
            // A 300 × 400 offset is a 3-4-5 triangle: its length is 500 and its angle is
            // atan2(400, 300).
            Assert.Equal(500, oblique[0], 6);
            Assert.Equal(Math.Atan2(400, 300), oblique[1], 6);
            var orthogonal = acad.MeasuringLength("起点", false);
            // The orthogonal mode keeps the larger component, 400, and its vertical angle π/2
            // rounded to 3 places, 1.571.
            Assert.Equal(new[] { 400, 1.571, 0, 0 }, orthogonal);
        }

        [Fact]
        public void DrawsAPolylineAndGivesItsAreaAndLength()
        {
            // The open path's three segments measure 2000 + 1000 + 2000 = 5000, giving 5.0. The
            // enclosed area of 2,000,000 gives 2.0. The 5 becomes the polyline's constant width.
            var r = acad.MB_DrawPolyLine_GetAreaLength(new[] { 0.0, 0, 2000, 0, 2000, 1000, 0, 1000 }, 5);
            Assert.Equal(new[] { 2.0, 5.0 }, r);
            Assert.Equal(5, Host.Database.ModelSpace.OfType<Db.Polyline>().Single().ConstantWidth);
        }

        [Fact]
        public void NumbersPickedBarsAcrossTheirRowWithTheirLengths()
        {
            foreach (var (x, len) in new[] { (0.0, 2400.0), (200.0, 2400.0), (100.0, 3000.0) })
                ToCAD.Document.AddLine(new[] { x, 0 }, new[] { x, len });
            Input.Add(Input.All);
            // Each bar loses both end deductions: 2400 - 25 - 25 = 2350 and 3000 - 50 = 2950. The
            // results follow X (0, 100, 200), so the long bar comes second. The labels join
            // prefix, number and length, and each picked line takes color 2.
            var lengths = acad.PickLineLength(25, 25, 2, 100, "A", 1);
            Assert.Equal(new[] { 2350, 2950, 2350 }, lengths);
            Assert.Equal(new[] { "A1-D2350", "A2-D2950", "A3-D2350" }, Texts());
            Assert.All(Host.Database.ModelSpace.OfType<Db.Line>(), l => Assert.Equal(2, l.ColorIndex));
        }

        [Fact]
        public void NumbersPickedArcsAcrossTheirRowWithTheirLengths()
        {
            // Upright chords side by side: the arcs are taken by X, largest first.
            foreach (var (x, r) in new[] { (0.0, 500.0), (1000.0, 300.0), (2000.0, 400.0) })
                ToCAD.Document.AddArc(new[] { x, 0 }, r, -Math.PI / 3, Math.PI / 3);
            // Each arc spans 120°, so its length is r · 2π/3: 837.8, 628.3 and 1047.2 for r = 400,
            // 300 and 500. These are given in tens as 840, 630 and 1050, ordered by X from 2000
            // down to 0.
            Input.Add(Input.All);
            var lengths = acad.PickArcLength(0, 0, 2, 100, "A", 1);
            Assert.Equal(new[] { "A1_840", "A2_630", "A3_1050" }, Texts());
            Assert.Equal(new[] { 840, 630, 1050 }, lengths);
        }

        [Fact]
        public void LimitLinesCloserThanTheGapCountOnce()
        {
            // With a gap of 100, lines at 0 and 50 count once, as do 300 and 350, leaving 0 and
            // 300 in ascending order.
            foreach (var x in new[] { 350.0, 0, 300, 50 })
                ToCAD.Document.AddLine(new[] { x, 0 }, new[] { x, 1000 });
            Input.Add(Input.All);
            // The axis flag 0 (vertical lines give X), then the kept positions.
            Assert.Equal(new[] { 0.0, 0, 300 }, acad.DragSelectLine_OneWay("", 100));
        }

        [Fact]
        public void LabelsEachLongSegmentOfABarWithItsLength()
        {
            var bar = ToCAD.Document.AddLightWeightPolyline(new[] { 0.0, 0, 3000, 0, 3000, 2000, 3000, 2300 });
            bar.SetXData("jg", new object[] { 1000, "1", 1000, "0", 1000, "", 1000, "", 1000, "0", 1000, "" });
            Input.Add(Input.All);
            acad.DimensionReinforcingBarsLength1(100);
            // Segments of 3000 and 2000 get labels. The last 300-long segment gets none.
            Assert.Equal(new[] { "3000", "2000" }, Texts());
            // The label of the vertical segment is turned by π/2.
            Assert.Equal(Math.PI / 2, Host.Database.ModelSpace.OfType<Db.DBText>().Last().Rotation, 6);
        }

        [Fact]
        public void ReadsSectionLabelsOfBeamsAndSlabs()
        {
            ToCAD.Document.AddText("b200x500", new[] { 1000.0, 2000 }, 100);
            ToCAD.Document.AddText("b250x600(模板标高)", new[] { 0.0, 0 }, 100);
            ToCAD.Document.AddText("KL1", new[] { 0.0, 500 }, 100);
            Input.Add(Input.All);
            // Of the three texts, only "b200x500" yields an entry: the label with the bracketed
            // suffix and "KL1" give none.
            var found = acad.MB_NormalPositionSection(4).Single();
            // The entry holds the width part, the height and the insertion X and Y formatted with
            // N3 in the current culture.
            Assert.Equal(new[] { "b200", "500", 1000.ToString("N3"), 2000.ToString("N3") }, found);
        }

        [Fact]
        public void SplitsTextsOfALayerByRotation()
        {
            ToCAD.Layers.Add("标注");
            var upright = ToCAD.Document.AddText("A", new[] { 0.0, 0 }, 100);
            var turned = ToCAD.Document.AddText("B", new[] { 500.0, 0 }, 100);
            upright.Layer = turned.Layer = "标注";
            turned.Rotation = Math.PI / 2;
            // The first answer picks the text whose layer is split, then all texts are taken.
            Input.Add(upright, Input.All);
            // Texts of different rotations move to different layers, and neither stays on the
            // original.
            acad.LayerSplit();
            Assert.NotEqual("标注", upright.Layer);
            Assert.NotEqual("标注", turned.Layer);
            Assert.NotEqual(upright.Layer, turned.Layer);
        }

        [Fact]
        public void AddsLayersAndTurnsThemOnAndOff()
        {
            acad.AddLayer("梁", 1);
            acad.AddLayer("柱");
            // Only 梁 took color 1; 柱 was added without it.
            Assert.Equal("梁", new[] { "柱", "梁" }.Single(n => ToCAD.Layers.get_Item(n).Color == 1));
            acad.ShowOrOffLayer(new[] { "梁" }, false);
            Assert.False(ToCAD.Layers.get_Item("梁").LayerOn);
            // Every layer but the named ones is turned off; 梁 stays as it was.
            acad.CloseOtherLayer(new[] { "梁" }, false);
            Assert.False(ToCAD.Layers.get_Item("0").LayerOn);
            Assert.False(ToCAD.Layers.get_Item("柱").LayerOn);
            acad.ShowOrOffAllLayer(true);
            // Turning all layers on also restores 梁, so every layer index reports LayerOn.
            Assert.True(Enumerable.Range(0, ToCAD.Layers.Count).All(i => ToCAD.Layers.get_Item(i).LayerOn));
        }

        [Fact]
        public void EmbeddedColumnSizeStaysWhenTheCornerPickIsCancelled()
        {
            string gj2 = "", jiemian = "400x600";
            // No input is queued, so the corner pick is cancelled and the section passed by ref
            // stays unchanged.
            acad.PickEmbeddedColumnSize_wg(ref gj2, ref jiemian, true, 1);
            Assert.Equal("400x600", jiemian);
        }
    }
}
