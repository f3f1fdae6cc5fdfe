/*
 * Drives a late-bound document wrapper against the CAD host. After Host.Reset it adds a line and a
 * text, queues scripted input, then checks point prompts, filtered selection and text-style
 * properties. The CAD collection keeps these tests from running in parallel with others in that
 * collection.
 */
using AutoCAD;
using Grand.CAD;
using AcadDocument = Grand.CAD.AcadDocument;
using Xunit;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Tests.Grand
{
    [Collection("CAD")]
    public class CadTests
    {
        [Fact]
        public void LateBoundDocumentPicksSelectsAndKeepsTextStyles()
        {
            Host.Reset();
            ToCAD.Document.AddLine(new[] { 0.0, 0 }, new[] { 10.0, 0 });
            ToCAD.Document.AddText("KL1", new[] { 5.0, 5 }, 3);
            var doc = new AcadDocument(((Application)AcApp.AcadApplication).ActiveDocument);

            // Queued answers are consumed in order: the point first, then a cancel that makes the
            // second prompt return null.
            Input.Add(new[] { 1.0, 2.0 }, Input.Cancel, Input.All);
            Assert.Equal(2.0, doc.Utility.GetPoint("点").Value.Y);
            Assert.Null(doc.Utility.GetPoint("点"));
            // DXF group code 0 filters by entity type, so only the text is selected, not the line.
            var texts = doc.Utility.SelectEntityS(new[] { new AcadTypeValue(0, "TEXT") });
            Assert.Equal(1, texts.Count);
            Assert.Equal("KL1", ((ToCAD.Entity)texts[0]).TextString);

            doc.TextStyles.Add("国标").Font = new AcadFontType("SimSun", true, false);
            doc.TextStyles["国标"].Width = 0.7;
            Assert.Equal("SimSun", doc.TextStyles["国标"].Font.Typeface);
            Assert.True(doc.TextStyles["国标"].Font.Bold);
            Assert.Equal(0.7, doc.TextStyles["国标"].Width);
        }
    }
}
