/*
 * Drives the CAD helper against a host whose drawing and user input are scripted. Each test adds
 * texts or entities to the document and queues the picks and answers the helper will ask for
 * through Input.Add. It then checks what the helper returns and what it changed in the drawing.
 * The constructor resets the host before every test, so queued input and drawn entities do not
 * carry over. The CAD collection keeps tests that share that host from running at the same time.
 */
using System;
using System.Data;
using System.Linq;
using AutoCAD;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Xunit;
using Acad = EvvaNor.Acad;

namespace Tests.EvvaNor
{
    /// <summary>The template program's CAD helper on the AutoCAD stand-in, answered from its input queue.</summary>
    [Collection("CAD")]
    public class AcadTests
    {
        readonly Acad acad = new Acad();

        public AcadTests()
        {
            Host.Reset();
        }

        [Fact]
        public void ConnectsWithTheStandardTextStyle()
        {
            Assert.True(acad.ConnectCAD());
            // Connecting must set up the 国标 text style with a width factor of 0.7, compared to six
            // decimals.
            Assert.Equal(0.7, new Application().ActiveDocument.TextStyles["国标"].Width, 6);
        }

        [Fact]
        public void PicksTextsOneByOneOrByTheMeasuringTool()
        {
            var label = ToCAD.Document.AddText("TB1", new[] { 0.0, 0 }, 200);
            ToCAD.Document.AddText(" KZ2 ", new[] { 900.0, 0 }, 200);
            Input.Add(label);
            // The picked label returns its text and takes the colour passed as the second
            // argument.
            Assert.Equal("TB1", acad.PickText("选择文字", 1));
            Assert.Equal(1, label.Color);
            // With the input queue used up, the next pick returns an empty string.
            Assert.Equal("", acad.PickText("选择文字"));

            Input.Add(0, Input.All);
            // Menu choice 0 followed by select-all returns the texts trimmed, so " KZ2 " comes
            // back as "KZ2". The order is not fixed, so the result is sorted before comparing.
            Assert.Equal(new[] { "KZ2", "TB1" }, acad.PickTool(0, 100).OrderBy(s => s));
        }

        [Fact]
        public void MeasuresPickedLengthsAndLabelsThemRoundedToFive()
        {
            Input.Add(new[] { 0.0, 0 }, new[] { 300.0, 400 });
            // From (0,0) to (300,400) the result is the length 500, the angle atan2(400,300) in
            // radians, and two zeros, each rounded to six places.
            Assert.Equal(new[] { 500, Math.Round(Math.Atan2(400, 300), 6), 0, 0 }, acad.MeasuringLength("起点", true).Select(v => Math.Round(v, 6)));
            Input.Add(new[] { 0.0, 0 }, new[] { 1200.0, 500 });
            // From (0,0) to (1200,500) with false, the result is the horizontal run of 1200, not
            // the diagonal of 1300.
            Assert.Equal(1200, acad.MeasuringLength1("起点", false));

            // Menu 1: two-point lengths until a pick is cancelled.
            Input.Add(1, new[] { 0.0, 0 }, new[] { 0.0, 1498 }, Input.Cancel);
            // The picked 1498 is rounded to the nearest 5, giving 1500. That value is returned and
            // also written as the only text in model space.
            Assert.Equal(new[] { "1500" }, acad.PickTool(0, 100));
            Assert.Equal("1500", Host.Database.ModelSpace.OfType<DBText>().Single().TextString);
        }

        [Fact]
        public void CountsLabelledItemsAndMergesTheSameText()
        {
            // Equal labels are merged even with another label of their model between them.
            foreach (var (text, x) in new[] { ("GG80-12", 0.0), ("GG80-10", 250.0), ("GG80-12", 500.0), ("GG100", 1000.0), ("TB1", 1500.0) })
                ToCAD.Document.AddText(text, new[] { x, 0 }, 100);
            Input.Add(Input.All, "GG");
            DataTable t = acad.QuantityStatistics();
            // GG80-10 and GG80-12 share the model GG80, with the number after the dash in 数量. The
            // two GG80-12 labels merge into one row with 2 in 去重后数量. TB1 is left out because the
            // typed filter is "GG".
            Assert.Equal(new[] { "GG100|GG100|0|1", "GG80-10|GG80|10|1", "GG80-12|GG80|12|2" },
                t.Rows.Cast<DataRow>().Select(r => r["类型"] + "|" + r["型号"] + "|" + r["数量"] + "|" + r["去重后数量"]));
        }

        [Fact]
        public void ReadsTheHoleCountAndStripOfABeamLabel()
        {
            var label = ToCAD.Document.AddText("2X孔选梁1", new[] { 0.0, 0 }, 100);
            ToCAD.Document.AddText("JLT", new[] { 500.0, 0 }, 100);
            Input.Add(Input.All);
            string gjmc = "", tiao = "";
            int sl = 0, ks = 0;
            float b = 0, h = 0;
            acad.MB_PickBeamData(ref gjmc, ref sl, ref ks, ref tiao, ref b, ref h, 3);
            // Picking with 3 reads the hole count 2 and the strip 孔选梁 from "2X孔选梁1", and colours
            // the label 3.
            Assert.Equal((2, "孔选梁", 3), (ks, tiao, label.Color));
            // Only a whole type token names the member; the label's last digit does not.
            Assert.Equal("JLT", gjmc);
        }

        [Fact]
        public void TakesTheScaleOfAPickedBlock()
        {
            Database db = Host.Database;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                var space = (BlockTableRecord)tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite);
                space.AppendEntity(new BlockReference(new Point3d(0, 0, 0), ObjectId.Null) { ScaleFactors = new Scale3d(50) });
                tr.Commit();
            }
            Input.Add(Input.All);
            // The first call takes the picked block's scale factor of 50. With the input then used
            // up, the second call returns 1.
            Assert.Equal(50f, acad.GetScale());
            Assert.Equal(1f, acad.GetScale());
        }
    }
}
