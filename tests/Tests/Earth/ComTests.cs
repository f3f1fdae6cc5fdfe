/*
 * Checks the `C_Document` wrapper over the AutoCAD COM `ActiveDocument`: layer count and lookup by
 * name, `GetPoint` fed by scripted input, and a named selection set filtered by entity type. The
 * "CAD" collection keeps these tests from running alongside others that share the host.
 */
using AutoCAD;
using Earth.COM.CAD;
using Xunit;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Tests.Earth
{
    [Collection("CAD")]
    public class ComTests
    {
        [Fact]
        public void DocumentReachesLayersSelectionsAndPoints()
        {
            Host.Reset();
            ToCAD.Layers.Add("钢筋");
            ToCAD.Document.AddLine(new[] { 0.0, 0 }, new[] { 10.0, 0 });
            ToCAD.Document.AddText("KL1", new[] { 5.0, 5 }, 3);
            var doc = new C_Document(((Application)AcApp.AcadApplication).ActiveDocument);

            Assert.Equal(ToCAD.Layers.Count, doc.Layers.Count);
            Assert.NotNull(doc.Layers["钢筋"]);

            // One point is queued, then a cancel, so the second `GetPoint` returns null.
            Input.Add(new[] { 3.0, 4.0 }, Input.Cancel);
            // The 2D input comes back as a 3D point with z = 0.
            Assert.Equal(new[] { 3.0, 4.0, 0 }, doc.Utility.GetPoint("点"));
            Assert.Null(doc.Utility.GetPoint("点"));

            Input.Add(Input.All);
            var set = doc.AddSelectionSet("texts");
            // Filter code 0 selects by entity type, so only the text is taken and the line is left
            // out.
            set.SelectOnScreen(new short[] { 0 }, new object[] { "TEXT" });
            Assert.Equal(1, set.Count);
            Assert.Equal("texts", set.Name);
        }
    }
}
