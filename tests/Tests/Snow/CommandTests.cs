/*
 * Drives a Canvas through its named commands the way a user would. Each test starts a command by
 * name, then feeds it clicks, right-clicks, typed text or Escape, and calls Idle before reading
 * EntityS. Edit commands pick an entity with a click on it and end the selection with a
 * right-click, then take their base and target points. Where a command is cancelled partway, a
 * host line is added afterwards and PushRecord is called, to show the cancel left no undo record
 * open.
 */
using System.Linq;
using Grand;
using Snow;
using Xunit;

namespace Tests.Snow
{
    /// <summary>The canvas's registered commands, run from clicks and typed input.</summary>
    public class CommandTests
    {
        /// <summary>
        /// Compares by the distance between the two points, so both coordinates together must lie
        /// within 1e-6; the message prints both points when they don't match.
        /// </summary>
        static void Near(Point2d expected, Point2d actual)
        {
            Assert.True((expected - actual).Length() < 1e-6, "expected " + expected.X + "," + expected.Y + " got " + actual.X + "," + actual.Y);
        }

        /// <summary>
        /// Hands back the very line object added to the canvas, so a test can read its end points
        /// after an edit command has changed it.
        /// </summary>
        static Canvas WithLine(Point2d a, Point2d b, out AcLine2D line)
        {
            var c = new Canvas();
            line = new AcLine2D(a, b);
            c.AddEntity(line);
            return c;
        }

        [Fact]
        public void LineTakesClicksAndTypedOffsets()
        {
            using (var c = new Canvas())
            {
                // Clicks at (0,0) and (100,0) make the first segment. The typed "0,50" is taken
                // from the last point, which puts the second segment's end at (100,50). Escape
                // ends the chain with two lines.
                c.Command("Line");
                c.Click(0, 0);
                c.Click(100, 0);
                c.Type("0,50");
                c.Escape();
                c.Idle();
                var lines = c.EntityS.OfType<AcLine2D>().ToList();
                Assert.Equal(2, lines.Count);
                Near(new Point2d(100, 0), lines[0].End);
                Near(new Point2d(100, 50), lines[1].End);
            }
        }

        [Fact]
        public void PLineEndsOnRightClick()
        {
            using (var c = new Canvas())
            {
                // Three clicks give three vertices. The right-click ends the polyline without
                // adding a point, so the count stays 3 and vertex 2 is the last click.
                c.Command("PLine");
                c.Click(0, 0);
                c.Click(100, 0);
                c.Click(100, 100);
                c.RightClick();
                c.Idle();
                var pl = Assert.Single(c.EntityS.OfType<AcPolyline2D>());
                Assert.Equal(3, pl.Count);
                Near(new Point2d(100, 100), pl[2]);

                // Cancelled after its start point, it leaves no undo record open to take in the
                // host's later edits: undo still removes the polyline, not the host's line.
                c.Command("PLine");
                c.Click(0, 50);
                c.Escape();
                c.Idle();
                var host = new AcLine2D(new Point2d(0, 0), new Point2d(50, 50));
                c.AddEntity(host);
                // Before this the canvas holds the first polyline and the host line. Only the host
                // may remain afterwards, so the record taken must be the first polyline's, not one
                // opened by the cancelled command.
                c.PushRecord();
                Assert.Equal(new Entity[] { host }, c.EntityS);
            }
        }

        [Fact]
        public void RectangIsClosedAndRefusesTinyBoxes()
        {
            using (var c = new Canvas())
            {
                // An 8 by 5 box is refused and adds nothing. The 200 by 100 box gives a closed
                // four-vertex polyline whose vertex 2 is the corner opposite the first click.
                c.Command("Rectang");
                c.Click(0, 0);
                c.Click(8, 5);
                c.Idle();
                Assert.Empty(c.EntityS);
                c.Command("Rectang");
                c.Click(0, 0);
                c.Click(200, 100);
                c.Idle();
                var r = Assert.Single(c.EntityS.OfType<AcPolyline2D>());
                Assert.True(r.Colsed);
                Assert.Equal(4, r.Count);
                Near(new Point2d(200, 100), r[2]);
            }
        }

        [Fact]
        public void CircleFromCentreAndRadius()
        {
            using (var c = new Canvas())
            {
                // The first click is the centre and the second a point on the circle, so (50,0)
                // gives radius 50.
                c.Command("Circle");
                c.Click(0, 0);
                c.Click(50, 0);
                c.Idle();
                var ci = Assert.Single(c.EntityS.OfType<AcCircle2D>());
                Assert.Equal(50, ci.Radius, 6);

                // Cancelled at the radius, it closes its undo record all the same.
                c.Command("Circle");
                c.Click(100, 0);
                c.Escape();
                c.Idle();
                var host = new AcLine2D(new Point2d(0, 0), new Point2d(50, 50));
                c.AddEntity(host);
                // The circle drawn above is the record taken here, leaving only the host line.
                c.PushRecord();
                Assert.Equal(new Entity[] { host }, c.EntityS);
            }
        }

        [Fact]
        public void ArcThroughThreePoints()
        {
            using (var c = new Canvas())
            {
                // (-100,0), (0,100) and (100,0) all lie on the circle of radius 100 round the
                // origin, so the arc must take that centre and radius.
                c.Command("Arc");
                c.Click(-100, 0);
                c.Click(0, 100);
                c.Click(100, 0);
                c.Idle();
                var a = Assert.Single(c.EntityS.OfType<AcArc2D>());
                Assert.Equal(100, a.Radius, 6);
                Near(new Point2d(0, 0), a.Center);
            }
        }

        [Fact]
        public void DimensionsTakeTwoPointsAndAPosition()
        {
            using (var c = new Canvas())
            {
                // Each dimension command takes two measured points and then the position of the
                // dimension line. Measure adds one more entity, three in all.
                c.Command("Dimaligned");
                c.Click(0, 0);
                c.Click(300, 0);
                c.Click(150, 60);
                c.Idle();
                Assert.Single(c.EntityS.OfType<AcDimAligned>());
                c.Command("Dimlinear");
                c.Click(0, -200);
                c.Click(300, -100);
                c.Click(150, -250);
                c.Idle();
                // The linear dimension keeps its second measured point as End, here (300,-100).
                var d = Assert.Single(c.EntityS.OfType<AcDimLinear>());
                Near(new Point2d(300, -100), d.End);
                c.Command("Measure");
                c.Click(-200, 0);
                c.Click(-200, 200);
                c.Click(-250, 100);
                c.Idle();
                Assert.Equal(3, c.EntityS.Count);
            }
        }

        [Fact]
        public void EraseRemovesThePickedEntity()
        {
            using (var c = WithLine(new Point2d(0, 0), new Point2d(100, 0), out var line))
            {
                // The click at (50,0) lies on the line and picks it; the right-click ends the
                // selection and erases it.
                c.Command("Erase");
                c.Click(50, 0);
                c.RightClick();
                c.Idle();
                Assert.Empty(c.EntityS);
            }
        }

        [Fact]
        public void CopyRepeatsUntilEscape()
        {
            using (var c = WithLine(new Point2d(0, 0), new Point2d(100, 0), out var line))
            {
                // After the pick, (-200,-200) is the base point. Each later click places one copy
                // displaced from it, first by (0,100) and then by (0,200), until Escape. With the
                // original at y 0, the starts are at 0, 100 and 200.
                c.Command("Copy");
                c.Click(50, 0);
                c.RightClick();
                c.Click(-200, -200);
                c.Click(-200, -100);
                c.Click(-200, 0);
                c.Escape();
                c.Idle();
                var ys = c.EntityS.OfType<AcLine2D>().Select(l => l.Start.Y).OrderBy(y => y).ToArray();
                Assert.Equal(new double[] { 0, 100, 200 }, ys);
            }
        }

        [Fact]
        public void MoveShiftsTheOriginal()
        {
            using (var c = WithLine(new Point2d(0, 0), new Point2d(100, 0), out var line))
            {
                // Base (-200,-200) to target (-150,-100) is a shift of (50,100). It moves the
                // original's start from (0,0) to (50,100) and adds no copy.
                c.Command("Move");
                c.Click(50, 0);
                c.RightClick();
                c.Click(-200, -200);
                c.Click(-150, -100);
                c.Idle();
                Assert.Single(c.EntityS);
                Near(new Point2d(50, 100), line.Start);
            }
        }

        [Fact]
        public void MirrorAddsAReflectedCopy()
        {
            using (var c = WithLine(new Point2d(0, 0), new Point2d(100, 0), out var line))
            {
                // The two clicks define the mirror line y = 50. The original stays put, and the
                // new entity reflects (100,0) to (100,100).
                c.Command("Mirror");
                c.Click(50, 0);
                c.RightClick();
                c.Click(-200, 50);
                c.Click(200, 50);
                c.Idle();
                Assert.Equal(2, c.EntityS.Count);
                Near(new Point2d(0, 0), line.Start);
                Near(new Point2d(100, 100), ((AcLine2D)c.EntityS[1]).End);
            }
        }

        [Fact]
        public void ScaleByTypedFactorIgnoresText()
        {
            using (var c = WithLine(new Point2d(0, 0), new Point2d(100, 0), out var line))
            {
                // The first run types "abc" as the factor, which is no number, so the end stays at
                // (100,0). The second run types 2 about base (0,0), which moves the end to
                // (200,0).
                c.Command("Scale");
                c.Click(50, 0);
                c.RightClick();
                c.Click(0, 0);
                c.Type("abc");
                c.Idle();
                Near(new Point2d(100, 0), line.End);
                c.Command("Scale");
                c.Click(50, 0);
                c.RightClick();
                c.Click(0, 0);
                c.Type("2");
                c.Idle();
                Near(new Point2d(200, 0), line.End);
            }
        }

        [Fact]
        public void RotateByTypedAngle()
        {
            using (var c = WithLine(new Point2d(0, 0), new Point2d(100, 0), out var line))
            {
                c.Command("Rotate");
                c.Click(50, 0);
                c.RightClick();
                c.Click(0, 0);
                // Turning 90 about (0,0) takes the end (100,0) to (0,100).
                c.Type("90");
                c.Idle();
                Near(new Point2d(0, 100), line.End);
            }
        }

        [Fact]
        public void ExplodeSplitsAPolyline()
        {
            using (var c = new Canvas())
            {
                // Three vertices make two segments, so exploding leaves two entities and no
                // polyline.
                c.AddEntity(new AcPolyline2D(new[] { new Point2d(0, 0), new Point2d(100, 0), new Point2d(100, 100) }, 1, false));
                c.Command("Explode");
                c.Click(50, 0);
                c.RightClick();
                c.Idle();
                Assert.Equal(2, c.EntityS.Count);
                Assert.DoesNotContain(c.EntityS, e => e is AcPolyline2D);
            }
        }

        [Fact]
        public void DTextPlacesTypedText()
        {
            using (var c = new Canvas())
            {
                c.Command("DText");
                c.Click(0, 0);
                // Until waits for the command to open its text box before any characters are
                // typed. The pick at (300,-200) and Escape then end the command.
                c.Until(() => c.textBox != null);
                c.Chars("C25");
                c.Pick(300, -200);
                c.Escape();
                c.Idle();
                var t = Assert.Single(c.EntityS.OfType<AcText>());
                Assert.Equal("C25", t.Text);
            }
        }

        [Fact]
        public void TrimCutsAtTheCuttingEdge()
        {
            using (var c = WithLine(new Point2d(-100, 0), new Point2d(100, 0), out var line))
            {
                c.AddEntity(new AcLine2D(new Point2d(0, -100), new Point2d(0, 100)));
                // The click at (0,50) picks the vertical line as the cutting edge, and the first
                // right-click ends the edges. The click at (50,0) picks the horizontal line's
                // right half, which is cut off at x 0.
                c.Command("Trim");
                c.Click(0, 50);
                c.RightClick();
                c.Click(50, 0);
                c.RightClick();
                c.Idle();
                var horizontal = c.EntityS.OfType<AcLine2D>().Single(l => l.Start.Y == 0 && l.End.Y == 0);
                Assert.Equal(0, System.Math.Max(horizontal.Start.X, horizontal.End.X), 6);
            }
        }

        [Fact]
        public void ExtendReachesTheBoundary()
        {
            using (var c = WithLine(new Point2d(0, 0), new Point2d(50, 0), out var line))
            {
                c.AddEntity(new AcLine2D(new Point2d(100, -100), new Point2d(100, 100)));
                // The boundary is the vertical line at x 100. Picking near the (50,0) end of the
                // short line stretches that end to the boundary.
                c.Command("Extend");
                c.Click(100, 50);
                c.RightClick();
                c.Click(40, 0);
                c.RightClick();
                c.Idle();
                var l = c.EntityS.OfType<AcLine2D>().Single(e => e.Start.Y == 0 && e.End.Y == 0);
                Assert.Equal(100, System.Math.Max(l.Start.X, l.End.X), 6);
            }
        }

        [Fact]
        public void ScaleAlsoScalesDimensions()
        {
            using (var c = new Canvas())
            {
                var aligned = new AcDimAligned(new Point2d(0, 0), new Point2d(100, 0), new Point2d(50, 20));
                var linear = new AcDimLinear(0, new Point2d(0, -50), new Point2d(100, -50), new Point2d(50, -80));
                c.AddEntity(aligned);
                c.AddEntity(linear);
                c.Command("Scale");
                // The clicks from (300,250) to (-300,-250) draw a box round both dimensions.
                // Scaling by 2 about (0,0) moves the aligned dimension's line from y 20 to y 40,
                // so its grip 2 sits at (0,40), and it moves the linear end from (100,-50) to
                // (200,-100).
                c.Click(300, 250);
                c.Click(-300, -250);
                c.RightClick();
                c.Click(0, 0);
                c.Type("2");
                c.Idle();
                var grips = new System.Collections.Generic.List<Grip>();
                aligned.GetGripPoints(grips);
                Near(new Point2d(0, 40), grips[2].Point.To2d());
                Near(new Point2d(200, -100), linear.End);
            }
        }

        [Fact]
        public void DTextTurnsATrailingPlusMinusCodeIntoTheSign()
        {
            using (var c = new Canvas())
            {
                c.Command("DText");
                c.Click(0, 0);
                c.Until(() => c.textBox != null);
                c.Chars("10%%P");
                c.Pick(300, -200);
                c.Escape();
                c.Idle();
                // Typed as 10%%P, the trailing code is replaced by the one sign character.
                Assert.Equal("10\u00B1", Assert.Single(c.EntityS.OfType<AcText>()).Text);
            }
        }

        [Fact]
        public void TrimKeepsPickedLinesThatNoEdgeCrosses()
        {
            using (var c = WithLine(new Point2d(-100, 0), new Point2d(100, 0), out var line))
            {
                c.AddEntity(new AcLine2D(new Point2d(0, -100), new Point2d(0, 100)));
                c.AddEntity(new AcLine2D(new Point2d(50, 0), new Point2d(50, 100)));
                c.Command("Trim");
                c.Click(0, 50);
                c.RightClick();
                // A crossing box over both the horizontal line and the uncut one at x 50.
                c.Click(70, 20);
                c.Click(40, -10);
                c.RightClick();
                c.Idle();
                // The line at x 50 meets no cutting edge, so trim leaves it whole, while the
                // horizontal line is still cut at x 0.
                Assert.Single(c.EntityS.OfType<AcLine2D>(), l => l.Start.X == 50 && l.End.X == 50);
                var horizontal = c.EntityS.OfType<AcLine2D>().Single(l => l.Start.Y == 0 && l.End.Y == 0);
                Assert.Equal(0, System.Math.Max(horizontal.Start.X, horizontal.End.X), 6);
            }
        }
    }
}
