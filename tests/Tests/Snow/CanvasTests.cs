/*
 * Drives Canvas through its own mouse and key handlers. With the view untouched, world (x, y) sits
 * at screen (400 + x, 300 - y). Commands run on the canvas's command thread, so the tests wait
 * with Prompt, Until and Idle before acting or asserting. Each canvas is disposed through using,
 * which also disposes its form.
 */
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Grand;
using Snow;
using Xunit;

namespace Tests.Snow
{
    /// <summary>Selection, snaps, grips, text editing, undo and the view, through the canvas's
    /// own mouse and key handling.</summary>
    public class CanvasTests
    {
        [Fact]
        public void ClickPicksAndBoxDirectionDecides()
        {
            using (var c = new Canvas())
            {
                var inside = new AcLine2D(new Point2d(0, 0), new Point2d(50, 0));
                var crossing = new AcLine2D(new Point2d(0, -100), new Point2d(0, 100));
                c.AddEntity(inside);
                c.AddEntity(crossing);
                c.Draw();
                // (0, 80) lies on the vertical line only, 80 units from the short one.
                c.Pick(0, 80);
                Assert.Equal(new Entity[] { crossing }, c.SeleEntityS);
                // Escape clears the selection before the next box starts.
                c.Key(Keys.Escape);
                // Left to right: only what lies wholly inside.
                c.Pick(-10, -20);
                // The first pick lands on empty space and starts a box; this second pick closes
                // it.
                c.Pick(60, 20);
                Assert.Equal(new Entity[] { inside }, c.SeleEntityS);
                c.Key(Keys.Escape);
                // Right to left: whatever it touches.
                c.Pick(60, 20);
                c.Pick(-10, -20);
                Assert.Equal(2, c.SeleEntityS.Count);
            }
        }

        [Fact]
        public void EmptySpaceBetweenCirclesPicksNothing()
        {
            using (var c = new Canvas())
            {
                // (78, 0) lies in both circles' boxes but 18 px from either outline.
                var a = new AcCircle2D(new Point2d(0, 60), 80);
                c.AddEntity(a);
                c.AddEntity(new AcCircle2D(new Point2d(0, -60), 80));
                c.Draw();
                // With nothing picked, the bounding box follows from the center and radius: (0,
                // 60) with r = 80 gives min X -80 and max Y 140.
                c.Pick(78, 0);
                Assert.Empty(c.SeleEntityS);
                var min = new Point3d();
                var max = new Point3d();
                a.GetBoundingBox(ref min, ref max);
                Assert.Equal(-80, min.X, 6);
                Assert.Equal(140, max.Y, 6);
            }
        }

        [Fact]
        public void SnapsToEndPointsAndIntersections()
        {
            using (var c = new Canvas())
            {
                c.AddEntity(new AcLine2D(new Point2d(0, 0), new Point2d(140, 0)));
                c.AddEntity(new AcLine2D(new Point2d(50, -40), new Point2d(50, 100)));
                // Command starts Line on the command thread; Prompt waits until its point tool is
                // installed.
                c.Command("Line");
                c.Prompt();
                // (137, 2) is within snap reach of the end point (140, 0), so findPoint becomes a
                // CatchPoint.
                c.Move(137, 2);
                c.Until(() => c.findPoint != null);
                Assert.Equal(typeof(CatchPoint), c.findPoint.GetType());
                c.Click(137, 2);
                c.Prompt();
                c.Move(52, -3);
                // (52, -3) is near the crossing (50, 0) of the two lines, which yields an
                // IntersectionPoint.
                c.Until(() => c.findPoint is IntersectionPoint);
                c.Click(52, -3);
                // Escape ends the command. Idle waits for its thread to finish before the last
                // entity is read.
                c.Escape();
                c.Idle();
                var drawn = (AcLine2D)c.EntityS.Last();
                Assert.Equal(new Point2d(140, 0), drawn.Start);
                Assert.Equal(new Point2d(50, 0), drawn.End);
            }
        }

        [Fact]
        public void GripDragsTheEndPoint()
        {
            using (var c = new Canvas())
            {
                var line = new AcLine2D(new Point2d(0, 0), new Point2d(100, 0));
                c.AddEntity(line);
                c.Draw();
                // The first pick selects the line and shows its grips; the next pick grabs the end
                // grip and the last drops it.
                c.Pick(50, 0);
                Assert.NotEmpty(c.Grips);
                c.Pick(100, 0);
                c.Pick(150, 50);
                Assert.Equal(new Point2d(150, 50), line.End);
            }
        }

        [Fact]
        public void DoubleClickEditsText()
        {
            using (var c = new Canvas())
            {
                var text = new AcText("AB", new Point3d(0, 0, 0), 50);
                c.AddEntity(text);
                c.Draw();
                // (1, 3) lies inside the text. The first pick selects it and the double click
                // opens the edit box.
                c.Pick(1, 3);
                c.DoubleClick(1, 3);
                Assert.NotNull(c.textBox);
                Assert.Equal("AB", c.textBox.Text);
                c.Chars("C25");
                // Clicking elsewhere commits the typed text and closes the box.
                c.Pick(300, -200);
                Assert.Null(c.textBox);
                Assert.Equal("C25", text.Text);
            }
        }

        [Fact]
        public void UndoAndRedoRestoreTheDocument()
        {
            using (var c = new Canvas())
            {
                var a = new AcLine2D(new Point2d(0, 0), new Point2d(100, 0));
                c.AddEntity(a);
                c.AddEntity(new AcLine2D(new Point2d(0, 100), new Point2d(100, 100)));
                c.AddEntity(new AcLine2D(new Point2d(0, 200), new Point2d(100, 200)));
                c.Draw();
                c.Pick(50, 0);
                c.Key(Keys.Delete);
                Assert.Equal(2, c.EntityS.Count);
                // PushRecord brings the deleted line back, and PopRecord removes it again.
                c.PushRecord();
                // Back where it was, not at a grip's index.
                Assert.Same(a, c.EntityS[0]);
                c.PopRecord();
                Assert.DoesNotContain(a, c.EntityS);
            }
        }

        [Fact]
        public void ZoomPanAndExtents()
        {
            using (var c = new Canvas())
            {
                var under = c.GetPoint(Canvas.Screen(100, 100));
                c.Wheel(100, 100, 120);
                // One wheel notch of 120 sets ZoomNum to 0.67.
                Assert.Equal(0.67, c.mContext.ZoomNum, 6);
                var after = c.GetPoint(Canvas.Screen(100, 100));
                // The zoom is anchored at the cursor, so the world point under (100, 100) barely
                // moves.
                Assert.True((after - under).Length() < 1, "the point under the cursor stays");

                var p = Canvas.Screen(0, 0);
                var before = c.GetPoint(p);
                // A 60 px middle drag pans the view so that the world point under the start of the
                // drag ends up under its end.
                c.Middle(p, new System.Drawing.Point(p.X + 60, p.Y));
                Assert.True((c.GetPoint(new System.Drawing.Point(p.X + 60, p.Y)) - before).Length() < 1);

                c.AddEntity(new AcLine2D(new Point2d(10000, 5000), new Point2d(12000, 6000)));
                c.Draw();
                // ShowAll fits the view to the drawing, so the line's midpoint lands inside the
                // client area.
                c.ShowAll();
                var s = c.FormPoint(new Point3d(11000, 5500, 0));
                Assert.True(c.ClientRectangle.Contains(s));
            }
        }
    }
}
