/*
 * Tests the drawing canvas through the Host driver. Commands start with Run and are answered by
 * clicks, keys and mouse events given in device pixels. Figures are then read back in world
 * coordinates, where y runs opposite to the screen: at the starting view, device (50,100) is world
 * (50,-100). Sketch lets a test add a figure whose Draw runs an action it supplies on the Monitor,
 * and Drawn is asserted on pixels to check what was painted. The cases cover line drawing, click
 * and window selection, snapping, dragging and grips, undo and redo, zoom and pan, text editing
 * and deletion.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Forming;
using Xunit;

namespace Tests.FormingCanvas
{
    /// <summary>
    /// A host's own figure, drawn by the given action.
    /// </summary>
    class Sketch : Figure
    {
        /// <summary>
        /// The action is kept and run on every Draw, so the figure repaints exactly what the test
        /// drew.
        /// </summary>
        readonly Action<Monitor> draw;
        public Sketch(Action<Monitor> draw) { this.draw = draw; }
        protected override void Draw(Monitor g) { draw(g); }
    }

    [Collection("WinForms")]
    public class CanvasTests
    {
        /// <summary>
        /// Takes world coordinates, with y already negated.
        /// </summary>
        static fLine Line(float x1, float y1, float x2, float y2)
        {
            return new fLine(new Pointf(x1, y1), new Pointf(x2, y2));
        }

        [Fact]
        public void LineCommandAddsALinePerClickedStep()
        {
            using (var c = new Host())
            {
                c.Run("Line");
                c.Answer(50, 100);
                c.Answer(250, 100);
                c.Answer(250, 200);
                // Three clicks make two segments, each end starting the next. The right click ends
                // the command.
                c.Answer(0, 0, MouseButtons.Right);
                var lines = c.All.Cast<fLine>().ToArray();
                Assert.Equal(2, lines.Length);
                Assert.Equal(new Pointf(50, -100), lines[0].Start);
                Assert.Equal(new Pointf(250, -100), lines[0].End);
                Assert.Equal(new Pointf(250, -200), lines[1].End);
                // The midpoints of both segments are painted. (150,150) lies on neither segment.
                Assert.True(c.Drawn(new Point(150, 100), new Point(250, 150)));
                Assert.False(c.Drawn(new Point(150, 150)));
            }
        }

        [Fact]
        public void ShortStepsAndACancelledPromptAddNoLine()
        {
            using (var c = new Host())
            {
                c.Run("Line");
                c.Answer(50, 100);
                c.Answer(55, 104);
                c.Answer(100, 100);
                c.Key(Keys.Escape);
                // The step to (55,104) draws nothing and instead becomes the start of the line
                // drawn to (100,100). Escape then ends the command.
                Assert.Equal(new Pointf(55, -104), ((fLine)c.All.Single()).Start);
                c.Run("Line");
                c.Answer(0, 0, MouseButtons.Right);
                // A right click at the first prompt ends the command with no line added.
                Assert.Single(c.All);
            }
        }

        [Fact]
        public void HostFiguresDrawArcsCirclesPolylinesAndDimensions()
        {
            using (var c = new Host())
            {
                var style = new DimensionStyle { LineLen = 10, StartOff = 5, BorderLen = 10, ArrowSize = 10, TextHeight = 10 };
                c.Entitys.Add(new Sketch(g =>
                {
                    g.DrawArc(new Pointf(50, -50), new Pointf(150, -50), 1);
                    g.FillCircle(new Pointf(300, -60), 10);
                    g.DrawPolyline(new[] { new VertexF(200, -200), new VertexF(300, -200) { Bulge = 1 }, new VertexF(300, -280) }, 0, false);
                    Monitor.DimRotated(g, style, new Vectorf(1, 0), new Pointf(50, -250), new Pointf(150, -250), new Pointf(0, -200), null);
                }));
                c.Invalidate();
                // Device (100,100) is the low point of the half circle from world (50,-50) to
                // (150,-50). Device (260,240) is the left extreme of the polyline's half circle
                // from (300,-200) to (300,-280).
                Assert.True(c.Drawn(new Point(100, 100), new Point(300, 60), new Point(250, 200), new Point(260, 240)));
                // The dimension line runs at world y -200, that is device 200, and the extension
                // lines are hit at x 50 and 150.
                Assert.True(c.Drawn(new Point(100, 200), new Point(50, 230), new Point(150, 230)));
                // These points lie inside the shapes but off their strokes, so they stay blank.
                Assert.DoesNotContain(new[] { new Point(100, 60), new Point(250, 240), new Point(100, 230) }, p => c.Drawn(p));
            }
        }

        [Fact]
        public void ClickSelectsTheFigureUnderTheCursor()
        {
            using (var c = new Host())
            {
                var a = Line(50, -100, 150, -100);
                var b = Line(50, -200, 150, -200);
                c.Entitys.Add(a);
                c.Entitys.Add(b);
                c.Click(100, 104);
                c.Click(100, 196);
                c.Click(300, 250);
                // Each click near a line adds it to the selection, the click on empty space leaves
                // the selection as it is, and the set lists figures in click order.
                Assert.Equal(new Figure[] { a, b }, c.SelectionSets);
                Assert.True(a.IsSelect && b.IsSelect);
                c.SelectOne = true;
                c.Click(100, 100);
                // With SelectOne, a click replaces the whole selection and deselects the other
                // line.
                Assert.Equal(new Figure[] { a }, c.SelectionSets);
                Assert.False(b.IsSelect);
            }
        }

        [Fact]
        public void WindowSelectsWhatLiesInsideAndCrossingWhatItTouches()
        {
            using (var c = new Host())
            {
                var inside = Line(50, -100, 150, -100);
                var across = Line(100, -150, 300, -150);
                c.Entitys.Add(inside);
                c.Entitys.Add(across);
                c.Run("Delete");
                c.Click(20, 20);
                c.Click(200, 200);
                c.Answer(0, 0, MouseButtons.Right);
                // A box dragged left to right takes only figures wholly inside it, so only the
                // inside line is deleted. The reverse drag takes any figure the box touches.
                Assert.Equal(new Figure[] { across }, c.All);
                c.Run("Delete");
                c.Click(200, 200);
                c.Click(20, 20);
                c.Answer(0, 0, MouseButtons.Right);
                Assert.Empty(c.All);
            }
        }

        [Fact]
        public void EditorFindsFiguresByWindowOrCrossing()
        {
            using (var c = new Host())
            {
                var inside = Line(50, -100, 150, -100);
                var across = Line(100, -150, 300, -150);
                c.Entitys.Add(inside);
                c.Entitys.Add(across);
                var box = new Boundf(new Pointf(20, -20), new Pointf(200, -200));
                Assert.Equal(new Figure[] { inside }, c.Editor.FindEntityAll(box, true, null));
                // true asks for figures wholly inside the box and false for any figure it touches.
                // The touching result lists across first.
                Assert.Equal(new Figure[] { across, inside }, c.Editor.FindEntityAll(box, false, null));
            }
        }

        [Fact]
        public void PointsSnapToEndsCrossingsAndTheNearestPoint()
        {
            using (var c = new Host())
            {
                c.Entitys.Add(Line(50, -100, 250, -100));
                c.Entitys.Add(Line(150, -50, 150, -250));
                c.Run("Line");
                // Snap sets the mode for the next answer. (253,103) lands on the end (250,-100),
                // (152,104) on the crossing (150,-100), and (100,104) on the nearest point
                // (100,-100).
                c.Snap(253, 103, "端点");
                c.Answer(253, 103);
                c.Snap(152, 104, "交点");
                c.Answer(152, 104);
                c.Snap(100, 104, "最近点");
                c.Answer(100, 104);
                c.Answer(0, 0, MouseButtons.Right);
                // The two given lines come first, so Skip(2) leaves only the drawn ones.
                var drawn = c.All.Skip(2).Cast<fLine>().ToArray();
                Assert.Equal(new Pointf(250, -100), drawn[0].Start);
                Assert.Equal(new Pointf(150, -100), drawn[0].End);
                Assert.Equal(new Pointf(100, -100), drawn[1].End);
            }
        }

        [Fact]
        public void DraggingASelectedLineMovesIt()
        {
            using (var c = new Host())
            {
                var a = Line(50, -100, 150, -100);
                c.Entitys.Add(a);
                c.Down(100, 100);
                c.Move(130, 140, MouseButtons.Left);
                c.Up(130, 140);
                // A drag of (30,40) device pixels moves both ends by (30,-40) in world units.
                Assert.Equal(new Pointf(80, -140), a.Start);
                Assert.Equal(new Pointf(180, -140), a.End);
            }
        }

        [Fact]
        public void DraggingAGripMovesThatEndOnTheNextClick()
        {
            using (var c = new Host())
            {
                var a = Line(50, -100, 150, -100);
                c.Entitys.Add(a);
                c.Click(100, 100);
                c.Click(150, 100);
                c.Move(200, 150);
                // The first click selects the line and the second picks up its end grip. Moving
                // only previews, and the end stays put until the next click.
                Assert.Equal(new Pointf(150, -100), a.End);
                c.Click(200, 150);
                Assert.Equal(new Pointf(50, -100), a.Start);
                Assert.Equal(new Pointf(200, -150), a.End);
            }
        }

        [Fact]
        public void UndoRestoresAMovedFigureAndRedoMovesItAgain()
        {
            using (var c = new Host())
            {
                var a = Line(50, -100, 150, -100);
                c.Entitys.Add(a);
                c.Down(100, 100);
                c.Move(100, 150, MouseButtons.Left);
                c.Up(100, 150);
                c.Revoke();
                Assert.Equal(new Pointf(50, -100), a.Start);
                c.Redo();
                // Undo puts the line back at y -100, and redo repeats the move to -150.
                Assert.Equal(new Pointf(50, -150), a.Start);

                // A new move after an undo leaves nothing to redo.
                c.Revoke();
                c.Down(100, 100);
                c.Move(100, 200, MouseButtons.Left);
                c.Up(100, 200);
                c.Redo();
                // The new drag after the undo clears what could be redone, so Redo changes nothing
                // and the line stays at -200.
                Assert.Equal(new Pointf(50, -200), a.Start);
            }
        }

        [Fact]
        public void UndoTakesBackADrawnLineAndRestoresADeletedOne()
        {
            using (var c = new Host())
            {
                c.Run("Line");
                c.Answer(50, 100);
                c.Answer(250, 100);
                c.Answer(0, 0, MouseButtons.Right);
                var line = c.All.Single();
                c.Revoke();
                Assert.Empty(c.All);
                c.Redo();
                c.Click(150, 100);
                c.Run("Delete");
                Assert.Empty(c.All);
                c.Revoke();
                // One undo of the delete brings back the same object the line command drew.
                Assert.Equal(new[] { line }, c.All);
            }
        }

        [Fact]
        public void WheelZoomsAboutTheCursorMiddleDragPansAndShowAllFits()
        {
            using (var c = new Host())
            {
                c.Wheel(120, 100, 100);
                // A wheel delta of 120 zooms by 1.5 and keeps world (100,-100) under the cursor at
                // (100,100).
                Assert.Equal(1.5f, c.View.Scale);
                Assert.Equal(new Pointf(100, -100), c.View.DeviceToWorld(new Point(100, 100)));
                c.Down(100, 100, MouseButtons.Middle);
                c.Move(160, 100, MouseButtons.Middle);
                // A 60 pixel middle drag pans so that the same world point follows the cursor.
                Assert.Equal(new Pointf(100, -100), c.View.DeviceToWorld(new Point(160, 100)));
                c.Entitys.Add(new Sketch(g => g.Around(new[] { new VertexF(0, 0), new VertexF(100, 0) }, 4, 4, 50, 1)));
                c.ShowAll();
                // ShowAll fits this figure into the view, so its points at y 60 and -60 both end
                // up painted on screen.
                Assert.True(c.Drawn(c.View.WorldToDevice(new Pointf(50, 60)), c.View.WorldToDevice(new Pointf(50, -60))));
            }
        }

        [Fact]
        public void DoubleClickedTextTakesTypedCharactersAndCommitsOnAClickOutside()
        {
            using (var c = new Host())
            {
                var t = new fText(new Pointf(100, -100), "a", 10);
                c.Entitys.Add(t);
                // The empty-space click first clears any selection.
                c.Click(200, 150);
                c.DoubleClick(103, 95);
                c.Type("XY");
                Assert.Equal("a", t.Text);
                c.Click(300, 250);
                // Typed characters wait until a click outside commits them, and one undo restores
                // the old text.
                Assert.Equal("XY", t.Text);
                c.Revoke();
                Assert.Equal("a", t.Text);
            }
        }

        [Fact]
        public void DeleteKeyRemovesTheSelectionUnlessAHandlerKeepsIt()
        {
            using (var c = new Host())
            {
                var a = Line(50, -100, 150, -100);
                c.Entitys.Add(a);
                var kept = true;
                // The handler receives the list about to be deleted. Clearing it keeps the line,
                // and once it stops clearing, Delete removes the selection.
                c.SoonDeleteEntity += es => { if (kept) es.Clear(); };
                c.Click(100, 100);
                c.Key(Keys.Delete);
                Assert.Single(c.All);
                kept = false;
                c.Click(100, 100);
                c.Key(Keys.Delete);
                Assert.Empty(c.All);
            }
        }
    }
}
