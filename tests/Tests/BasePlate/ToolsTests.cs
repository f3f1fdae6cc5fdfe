/*
 * Exercises BasePlate tools through the Doc test harness, which sends clicks, picks,
 * double-clicks, typed input and label edits to a drawing. Drawing tools start through Command or
 * setTool, while entities built directly are placed in a Doc and edited through their labels or
 * grips. Forms a tool opens are handled in callbacks registered with Doc.WhenShown, and private
 * fields are read by name through Field. Results are checked on the entities, on the sheet rows
 * pile caps write, on a project saved and reopened, on captured draw strokes, and on the table
 * book collected by Ui.Book.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using BasePlate;
using BasePlate.Pit;
using Grand;
using Snow;
using Xunit;

namespace Tests.BasePlate
{
    /// <summary>
    /// BasePlate's openings, pits, pile caps, beams, multi-lines, dimensions, offset, paste and
    /// table, on a drawing tab. No ribbon item or panel names the drawing tools (README), so those
    /// run as the canvas runs a command; the rest start from their grip, double-click or button.
    /// </summary>
    public class ToolsTests
    {
        /// <summary>
        /// Reads a member by name through Ui.Get; the cast throws if the value is not a T.
        /// </summary>
        static T Field<T>(object o, string name) => (T)Ui.Get(o, name);

        /// <summary>Keeps the polylines drawn, each with its colour.</summary>
        class Strokes : ExplodeGeometry
        {
            /// <summary>
            /// One entry per DrawPolyline call, paired with the base's colour at the time of that
            /// call.
            /// </summary>
            public readonly List<KeyValuePair<Color, List<Point2d>>> Lines = new List<KeyValuePair<Color, List<Point2d>>>();

            public Strokes() : base(null)
            {
            }

            /// <summary>
            /// ToList copies the points, so later changes to the caller's list do not reach the
            /// stored stroke.
            /// </summary>
            public override void DrawPolyline(IList<Point2d> ps, double wide, bool close) => Lines.Add(new KeyValuePair<Color, List<Point2d>>(mColor, ps.ToList()));
        }

        /// <summary>
        /// Builds a DbLine at z = 0 between two plan points.
        /// </summary>
        static DbLine Line(double x1, double y1, double x2, double y2) => new DbLine(new Point3d(x1, y1, 0), new Point3d(x2, y2, 0));

        [Fact]
        public void PileCapBLaysItsMainBarsFromTheTypedSpec()
        {
            using (var d = new Doc())
            {
                d.Draw.Command(Equilateral_B.__DrawEquilateral_B);
                d.Click(0, 0);
                d.Idle();
                var cap = Assert.Single(d.Draw.EntityS.OfType<Equilateral_B>());
                d.Draw.ShowAll();
                // Label tag 7, found at -700,-1000, is given the spec "4C14@150".
                d.EditLabel(cap, Doc.Tag(7), -700, -1000, "4C14@150");
                var rows = cap.WriteSheet().OfType<string[]>().ToList();
                // Sheet columns as used here: 2 is the segment lengths, 3 the spec, 5 the row's
                // mark. Rows marked "A" are the main bars, "B" the other set.
                var main = rows.Where(r => r[5].StartsWith("A")).ToList();
                Assert.Equal(4, main.Count);
                Assert.All(main, r => Assert.Equal("C14", r[3]));
                Assert.Equal("180;1800;180", main[0][2]);
                Assert.Equal(4, rows.Count(r => r[5].StartsWith("B")));
            }
        }

        [Fact]
        public void PileCapCIsPlacedWhereClickedWithItsBarsAlongBothLegs()
        {
            using (var d = new Doc())
            {
                d.Draw.Command(Equilateral_C.__DrawEquilateral_C);
                d.Click(100, 50);
                d.Idle();
                var cap = Assert.Single(d.Draw.EntityS.OfType<Equilateral_C>());
                // The click point is stored as the cap's position, unchanged.
                Assert.Equal(new Point2d(100, 50), Field<Point2d>(cap, "Point"));
                d.Draw.ShowAll();
                // The typed text mixes count, spec and spacing as "5C16钢筋200"; the sheet must show
                // C16 on a 纵筋 row and a count of 2 on some row.
                d.EditLabel(cap, Doc.Tag(7), -600, -950, "5C16钢筋200");
                var rows = cap.WriteSheet().OfType<string[]>().ToList();
                Assert.Contains(rows, r => r[3] == "C16" && r[5].StartsWith("纵筋"));
                Assert.Contains(rows, r => r[4] == "2");
            }
        }

        [Fact]
        public void PileCapsKeepTheirBarsThroughTheProjectFile()
        {
            var caps = new List<Entity>();
            using (var d = new Doc())
            {
                d.Draw.Command(Equilateral_B.__DrawEquilateral_B);
                d.Click(0, 0);
                d.Idle();
                var cap = Assert.Single(d.Draw.EntityS.OfType<Equilateral_B>());
                d.Draw.ShowAll();
                d.EditLabel(cap, Doc.Tag(7), -700, -1000, "4C14@150");
                // mCore and Lend are changed before saving, so the round trip must carry them too.
                cap.mCore = Equilateral_B.布置方式.从桩心往两边;
                cap.Lend = null;
                caps.Add(cap);
            }
            using (var d = new Doc())
            {
                d.Draw.Command(Equilateral_C.__DrawEquilateral_C);
                d.Click(100, 50);
                d.Idle();
                var cap = Assert.Single(d.Draw.EntityS.OfType<Equilateral_C>());
                d.Draw.ShowAll();
                d.EditLabel(cap, Doc.Tag(7), -600, -950, "5C16钢筋200");
                cap.mCore = Equilateral_C.布置方式.从桩心往两边;
                cap.Lend = null;
                caps.Add(cap);
            }
            var project = new EProject();
            // Both caps go into one drawing in order, so es[0] is the B cap and es[1] the C cap
            // after reopening.
            project.AddDrawing("", caps);
            var path = ShellTests.Temp(".JCS");
            project.SaveFile(path);
            var again = new EProject();
            again.OpenFile(path);
            var es = again.DrawingS[0].EntityS;
            // Flattens the string rows into one text, so each comparison covers every cell in
            // order.
            string Sheet(List<object> rows) => string.Join("|", rows.OfType<string[]>().Select(r => string.Join(",", r)));
            Assert.Equal(Sheet(((Equilateral_B)caps[0]).WriteSheet()), Sheet(((Equilateral_B)es[0]).WriteSheet()));
            Assert.Equal(Sheet(((Equilateral_C)caps[1]).WriteSheet()), Sheet(((Equilateral_C)es[1]).WriteSheet()));
        }

        [Fact]
        public void OpeningsBeamIsEditedInTheFormItsButtonGripOpens()
        {
            var hole = new Protect();
            using (var d = new Doc(hole))
            {
                // The first pick selects the opening and the second hits its button grip. The
                // callback is registered between them, so it is in place when the form appears.
                d.Pick(300, 0);
                string shown = null;
                Doc.WhenShown<ProtectForm>(f =>
                {
                    // The form's own SnowDraw is wrapped in a Doc, so its label can be edited like
                    // a drawing's.
                    var form = new Doc(Field<SnowDraw>(f, "snowDraw"));
                    var e = form.Draw.EntityS.OfType<ProtectFormEntity>().Single();
                    form.EditLabel(e, Doc.Tag(2), 350, 950, "4C20");
                    shown = f.Text;
                });
                d.Pick(0, 800);
                Assert.Equal("特殊构件对话框", shown);
                var lower = Field<LowerBeamBase>(hole, "Lower");
                // The edit made inside the form reaches the first bar of the opening's lower beam.
                Assert.Equal("4C20", Field<ProtectJin[]>(lower, "Jins")[0]._jb.ToString());
            }
        }

        [Fact]
        public void OpeningsLowerBeamGrowsFromItsDimension()
        {
            var hole = new Protect();
            using (var d = new Doc(hole))
            {
                var lower = Field<LowerBeamBase>(hole, "Lower");
                // Matches the label whose tag is an array of the lower beam and index 0, the lower
                // beam's first dimension.
                d.EditLabel(hole, o => o is object[] a && a[0] == lower && Equals(a[1], 0), 1950, 250, "600");
                Assert.Equal(600, lower.JicuH);
                // After the edit the opening reports a height of 3700 and the first bar of the
                // lower beam sits at y = 870.
                Assert.Equal(3700, hole.Height);
                Assert.Equal(870, Field<ProtectJin[]>(lower, "Jins")[0].Y);
            }
        }

        [Fact]
        public void OpeningRefusesAHoleNarrowerThan50()
        {
            var hole = new Protect();
            using (var d = new Doc(hole))
            {
                // Width 30 is below 50 and is refused, so the width stays at its default of 1500;
                // 1800 is then accepted.
                d.EditLabel(hole, o => Equals(o, 0), 0, -350, "30");
                Assert.Equal(1500, hole.HoleWide);
                d.EditLabel(hole, o => Equals(o, 0), 0, -350, "1800");
                Assert.Equal(1800, hole.HoleWide);
            }
        }

        [Fact]
        public void PitOpensItsThreeDimensionalViewOnDoubleClick()
        {
            var pit = new WaterPit();
            using (var d = new Doc(pit))
            {
                int shown = -1;
                string brightest = null;
                Doc.WhenShown<Show3DForm>(f =>
                {
                    shown = f.View.Count();
                    // ImageMagick's import grabs the view's window and prints its brightest pixel,
                    // where "0" means fully black. A null result, when the callback never ran,
                    // counts as black and fails.
                    brightest = ShellTests.Run("import", "-window " + f.View.Handle + " -format %[fx:maxima] info:");
                });
                d.DoubleClick(0, -1000);
                Assert.Equal(1, shown);
                // The pit is on the window as it opens (and has been painted), not only after a redraw.
                Assert.NotEqual("0", brightest ?? "0");
            }
        }

        [Fact]
        public void LinesJoinIntoAMultiLineThatTakesAJoint()
        {
            using (var d = new Doc(Line(0, 0, 1000, 0), Line(1000, 800, 1000, 0)))
            {
                // The click at 500,0 joins the two lines meeting at 1000,0 into one three-point
                // multi-line, drawn in blue.
                d.Draw.Command(t => Bridge.FF(t));
                d.Click(500, 0);
                d.Idle();
                var m = Assert.Single(d.Draw.EntityS.OfType<MultiLines>());
                Assert.Equal(3, m.Points.Length);
                Assert.Equal(Color.Blue.ToArgb(), m.Color.ToArgb());

                d.Draw.Command(t => Bridge.FF3(t));
                // Adds a joint at x = 400 on the first leg, which becomes point 1.
                d.Click(400, 0);
                d.Idle();
                Assert.True(m.Points[1].Joint);
                var grips = new List<Grip>();
                m.GetGripPoints(grips);
                var j = Assert.Single(grips.OfType<MulJeTouGrip>());
                Assert.Equal(400, (int)j.Left);
                // The joint grip measures each way along the line: 400 back to the start, and
                // 600+800 = 1400 to the far end.
                Assert.Equal(1400, (int)j.Right.Value);
            }
        }

        [Fact]
        public void MultiLineTakesItsSpecFromItsLabelAndKeepsItsJointsInACopy()
        {
            var m = new MultiLines(new DbPolyline(new[] { new Point2d(0, 0), new Point2d(1000, 0), new Point2d(1000, 800) }, 50, false));
            // A vertex and a point 300 off the line are both refused; 600,5 lies within the line's
            // 50 width and is accepted.
            Assert.False(m.AddJeTou(new Point2d(1000, 0)));
            Assert.False(m.AddJeTou(new Point2d(500, 300)));
            Assert.True(m.AddJeTou(new Point2d(600, 5)));
            using (var d = new Doc(m))
            {
                // One label edit sets the name, the spec and the side text, which the copy must
                // keep.
                d.EditLabel(m, Doc.Tag(2), 300, 150, "L1 2B16 外侧");
                var c = (MultiLines)m.Copy();
                Assert.Equal("L1", c.Name);
                Assert.Equal("2B16", c.JBZJ.ToString());
                Assert.Equal("外侧", c.BZText);
                // The joint is inserted after the start point, giving four points, and is placed
                // on the line at 600,0, not at the pick.
                Assert.Equal(new[] { false, true, false, false }, c.Points.Select(p => p.Joint));
                Assert.Equal(new Point2d(600, 0), c.Points[1].P.To2d());
            }
        }

        [Fact]
        public void SleeveIsDrawnByItsDiagonal()
        {
            using (var d = new Doc())
            {
                d.Draw.Command(t => Bridge.FF4(t));
                d.Click(0, 0);
                // Opposite corners of the sleeve; both appear among its stored points.
                d.Click(600, 400);
                d.Idle();
                var s = Assert.Single(d.Draw.EntityS.OfType<RingSleeve>());
                var pts = Field<Point2d[]>(s, "mPoint");
                Assert.Contains(new Point2d(600, 400), pts);
                Assert.Contains(new Point2d(0, 0), pts);
            }
        }

        [Fact]
        public void ParallelLinesAreOutlinedAsABeam()
        {
            using (var d = new Doc(Line(0, 0, 2000, 0), Line(0, 300, 2000, 300)))
            {
                d.Draw.Command(Disting.__Select);
                // One click on each of the two parallel lines, then a right-click to end.
                d.Click(1000, 0);
                d.Click(1000, 300);
                d.RightClick();
                d.Idle();
                var box = Assert.Single(d.Draw.EntityS.OfType<AcPolyline2D>());
                var b = Entity.GetListBoundingBox(new Entity[] { box });
                Assert.Equal(0, b.X1, 3);
                Assert.Equal(2000, b.X2, 3);
                Assert.Equal(0, b.Y1, 3);
                // The outline's box runs from 0 to 2000 along the lines and from 0 to 300 between
                // them.
                Assert.Equal(300, b.Y2, 3);
            }
        }

        [Fact]
        public void PillarHatPreviewDrawsTheHatBarsInsideTheOutline()
        {
            using (var f = new MoForm())
            {
                f.Show();
                // Pumps messages so the form finishes loading and drawing before its view is read.
                Tests.Snow.Canvas.Pump(100);
                var g = new Strokes();
                Field<SnowDraw>(f, "SD").EndDraw(g);
                // Only red strokes are the hat bars; two are expected, and the first starts at
                // -260,-900 and ends at y = 490.
                var bars = g.Lines.Where(l => l.Key.ToArgb() == Color.Red.ToArgb()).Select(l => l.Value).ToList();
                Assert.Equal(2, bars.Count);
                Assert.Equal(new Point2d(-260, -900), bars[0][0]);
                Assert.Equal(490, bars[0].Last().Y, 6);
            }
        }

        [Fact]
        public void AlignedDimensionMeasuresBetweenItsClicks()
        {
            using (var d = new Doc())
            {
                d.Draw.setTool(new DrawAlignedDimTool());
                d.Pick(0, 0);
                d.Pick(300, 400);
                var dim = Assert.Single(d.Draw.EntityS.OfType<DbAlignedDim>());
                // Points 0,0 and 300,400 form a 3-4-5 triangle, so the dimension reads 500.
                Assert.Equal(500, dim.Length);
            }
        }

        [Fact]
        public void OffsetCopiesALineToThePickedSide()
        {
            using (var d = new Doc(Line(0, 0, 1000, 0)))
            {
                d.Draw.Command(EntityOffTool.EntityOff);
                // The distance is typed first; the tool then picks the line and the side, and -300
                // below gives the copy at y = -250.
                d.Type("250");
                d.Click(500, 0);
                d.Click(500, -300);
                d.Idle();
                var lines = d.Draw.EntityS.OfType<DbLine>().ToList();
                Assert.Equal(2, lines.Count);
                // The copy is added after the original, so it is lines[1].
                Assert.Equal(-250, lines[1].StartPoint().Y, 6);
            }
        }

        [Fact]
        public void TableSendsARowPerMultiLine()
        {
            var m = new MultiLines(new DbPolyline(new[] { new Point2d(0, 0), new Point2d(1000, 0), new Point2d(1000, 800) }, 50, false));
            EForm main;
            using (var d = Doc.InEForm(out main, m))
            {
                var book = Ui.Book(() =>
                {
                    Doc.Ribbon(main, "ribbonButton52");
                    d.Click(500, 0);
                    d.RightClick();
                    d.Idle();
                });
                // The first entry of the book is skipped; everything after it must be exactly one
                // Hashtable row.
                var row = (Hashtable)Assert.Single(book.Skip(1));
                // CD lists the multi-line's two legs, 1000 and 800, and JBZJ gives its spec.
                Assert.Equal(new[] { "1000", "800" }, (string[])row["CD"]);
                Assert.Equal("A8", row["JBZJ"]);
                main.Dispose();
            }
        }
    }
}
