/*
 * Exercises geometry and rendering outside any command: entity copies, the three colour modes of
 * GDI+ printing, polygon Booleans and offset, and chaining lines into a polyline. It also covers
 * the shape font's widths and strokes, grip edits of arcs and aligned dimensions, face cutting in
 * Solid.Union, the bounds of a text holding only a line break, and hatch picking. Bitmaps are
 * scanned pixel by pixel to see what was drawn. Solid's private point and index fields are set and
 * read by reflection.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Grand;
using Snow;
using Xunit;

namespace Tests.Snow
{
    /// <summary>Entity copies through SnowFile, GDI+ printing, polygon Booleans and offsets,
    /// polyline chaining and the shape-font text.</summary>
    public class GeometryTests
    {
        [Fact]
        public void CopyRoundTripsThroughSnowFile()
        {
            // The third value of each PolyPoint is its bulge. The copy must be a distinct object
            // that keeps that bulge, the closed flag, the colour and the layer.
            var pl = new AcPolyline2D(new[] { new PolyPoint(0, 0, 0.5), new PolyPoint(100, 0, 0), new PolyPoint(100, 50, 0) }, 3, true);
            pl.Color = Color.Red;
            pl.Layer = "rebar";
            var copy = (AcPolyline2D)pl.Copy();
            Assert.NotSame(pl, copy);
            Assert.Equal(3, copy.Count);
            Assert.Equal(0.5, copy.GetBulge(0));
            Assert.True(copy.Colsed);
            Assert.Equal(Color.Red.ToArgb(), copy.Color.ToArgb());
            Assert.Equal("rebar", copy.Layer);
            var text = (AcText)new AcText("2Φ25", new Point3d(5, 6, 0), 250).Copy();
            Assert.Equal("2Φ25", text.Text);
            Assert.Equal(250, text.Height);
        }

        /// <summary>
        /// Prints a red horizontal line at y 50, with the world box (0,0)-(100,100) on a 100 by 100
        /// bitmap. It then scans column 50 from the top and returns the first pixel that is not
        /// white, or white if nothing was drawn.
        /// </summary>
        static Color Printed(int colorMode)
        {
            using (var c = new Canvas())
            using (var bmp = new Bitmap(100, 100))
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                var line = new AcLine2D(new Point2d(0, 50), new Point2d(100, 50)) { Color = Color.Red };
                c.PrintingEntity(g, new List<Entity> { line }, new Point2d(0, 0), new Point2d(100, 100), new Rectangle(0, 0, 100, 100), true, colorMode, 3, 1);
                for (int y = 0; y < 100; y++)
                    if (bmp.GetPixel(50, y).ToArgb() != Color.White.ToArgb())
                        return bmp.GetPixel(50, y);
                return Color.White;
            }
        }

        [Fact]
        public void PrintsInColourGreyOrBlack()
        {
            // Mode 0 keeps the red, mode 1 gives an equal-channel grey darker than mid grey, and
            // mode 2 gives pure black.
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), Printed(0).ToArgb());
            var grey = Printed(1);
            Assert.True(grey.R == grey.G && grey.G == grey.B && grey.R > 0 && grey.R < 128);
            Assert.Equal(Color.Black.ToArgb(), Printed(2).ToArgb());
        }

        static Polygon Square(double x, double y, double s)
            => new Polygon(new[] { new Point2d(x, y), new Point2d(x + s, y), new Point2d(x + s, y + s), new Point2d(x, y + s) });

        [Fact]
        public void PolygonBooleansAndOffset()
        {
            var a = Square(0, 0, 100);
            var b = Square(50, 50, 100);
            // Two 100-unit squares overlapping by 50 on each axis share 2500. So the union is
            // 10000 + 10000 - 2500 = 17500 and the difference is 10000 - 2500 = 7500. Abs keeps
            // the checks free of winding direction.
            Assert.Equal(10000, System.Math.Abs(a.Area()), 6);
            Assert.Equal(2500, System.Math.Abs((a & b).Area()), 6);
            Assert.Equal(17500, System.Math.Abs((a + b).Area()), 6);
            Assert.Equal(7500, System.Math.Abs((a - b).Area()), 6);
            Assert.Equal(1, a.PointInPolygon(new Point2d(10, 10)));
            Assert.Equal(0, a.PointInPolygon(new Point2d(200, 10)));
            Assert.Null(a & Square(500, 500, 10));
            // The closed outline is offset on every side, with mitred corners.
            var grown = a.Offset(10);
            // Growing the 100 square by 10 on each side gives 120 by 120 = 14400, and (-5,50) lies
            // in the added band.
            Assert.Equal(14400, System.Math.Abs(grown.Area()), 6);
            Assert.Equal(1, grown[0].PointInPolygon(new Point2d(-5, 50)));
        }

        [Fact]
        public void FindPolylineChainsLinesAndArcs()
        {
            var first = new DbLine(new Point3d(0, 0, 0), new Point3d(100, 0, 0));
            // (100,100)-(100,0) runs backwards and must be joined at its end point. The line at
            // (500,500) touches nothing and is left out, giving the chain (0,0), (100,0),
            // (100,100), (0,100).
            var rest = new List<Entity>
            {
                new DbLine(new Point3d(100, 100, 0), new Point3d(100, 0, 0)),
                new DbLine(new Point3d(500, 500, 0), new Point3d(600, 500, 0)),
                new DbLine(new Point3d(0, 100, 0), new Point3d(100, 100, 0)),
            };
            var pl = new FindPolyline(first, rest).GetPolyline();
            Assert.Equal(4, pl.Count);
        }

        [Fact]
        public void ShippedFontDrawsLabelsAndBlanksTheRest()
        {
            var style = Rain.TextStyle.Default;
            // The bounds on the label's width are loose: it only has to be neither empty nor far
            // too wide at height 100.
            double w = Geometry.GetStringWidth("2Φ25@200", 100, 1);
            Assert.True(w > 400 && w < 1200, "width " + w);
            // A character the font lacks is a blank one height wide; a line end has no width.
            Assert.Equal(100, Geometry.GetStringWidth("钢", 100, 1), 6);
            Assert.Equal('\n', style.GetShape('\n').CharIndex);
            Assert.Equal(0, Geometry.GetStringWidth("\n", 100, 1));
            // Printing draws the strokes: digits leave ink, a blank leaves none.
            Assert.True(Ink("25") > 0);
            Assert.Equal(0, Ink("钢"));
        }

        /// <summary>
        /// Draws the text in black at height 50 on a white 200 by 100 bitmap and counts the pixels
        /// whose red channel is below 128.
        /// </summary>
        static int Ink(string text)
        {
            using (var bmp = new Bitmap(200, 100))
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                Geometry.GDIDrawText(g, Color.Black, text, new PointF(10, 10), 50, 1, 0);
                int n = 0;
                for (int x = 0; x < 200; x++)
                    for (int y = 0; y < 100; y++)
                        if (bmp.GetPixel(x, y).R < 128) n++;
                return n;
            }
        }

        [Fact]
        public void GripsReshapeArcsAndDimensions()
        {
            using (var c = new Canvas())
            {
                var arc = new DbArc(new Point3d(0, 0, 0), 100, 0, System.Math.PI);
                c.AddEntity(arc);
                c.Draw();
                // (71,71) is near the arc's 45° point and selects it. The next picks take the grip
                // at (0,100) and drop it at (0,50). The circle through (100,0), (0,50) and
                // (-100,0) has centre (0,k) with 10000 + k² = (50 - k)², so k = -75 and the radius
                // is 125.
                c.Pick(71, 71);
                c.Pick(0, 100);
                c.Pick(0, 50);
                Assert.Equal(125, arc.Radius, 6);
                Assert.Equal(-75, arc.Circle.Y, 6);
                c.Key(System.Windows.Forms.Keys.Escape);

                var dim = new AcDimAligned(new Point2d(-200, -200), new Point2d(100, -200), new Point2d(0, -140));
                c.AddEntity(dim);
                c.Draw();
                // The first pick selects the dimension on its line. The next two drag the end grip
                // from (100,-200) to (100,100), so the measured direction becomes 45°.
                c.Pick(-150, -140);
                c.Pick(100, -200);
                c.Pick(100, 100);
                var grips = new List<Grip>();
                dim.GetGripPoints(grips);
                Assert.True((grips[2].Point.To2d() - new Point2d(-230, -170)).Length() < 1e-6, "dimension line start " + grips[2].Point.X + "," + grips[2].Point.Y);
            }
        }

        /// <summary>
        /// Builds a one-triangle Solid by writing its private point and index arrays directly.
        /// </summary>
        static global::Snow.Bod.Solid Triangle(Point3d a, Point3d b, Point3d c)
        {
            var s = new global::Snow.Bod.Solid();
            var flags = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
            typeof(global::Snow.Bod.Solid).GetField("mPoints", flags).SetValue(s, new[] { a, b, c });
            typeof(global::Snow.Bod.Solid).GetField("mIndexs", flags).SetValue(s, new[] { 0, 1, 2 });
            return s;
        }

        [Fact]
        public void SolidUnionCutsAFaceAlongTheOverlapOfTheCrossingSegments()
        {
            // The areas of the pieces the flat triangle is cut into by an upright one.
            IEnumerable<double> Flat(global::Snow.Bod.Solid upright)
            {
                // Unions the upright triangle with the flat one of area 8 on z 0, then reads back
                // the resulting points and index list.
                var u = global::Snow.Bod.Solid.Union(upright, Triangle(new Point3d(0, 0, 0), new Point3d(4, 0, 0), new Point3d(0, 4, 0)));
                var flags = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance;
                var p = (Point3d[])typeof(global::Snow.Bod.Solid).GetField("mPoints", flags).GetValue(u);
                var ix = (int[])typeof(global::Snow.Bod.Solid).GetField("mIndexs", flags).GetValue(u);
                var flat = new List<double>();
                // Each run of three indices is one triangle. Only those with every vertex on z 0
                // are kept, and their area is half the length of the % product of two edges.
                // Rounding to six places hides float noise, and sorting makes the result
                // independent of face order.
                for (int i = 2; i < ix.Length; i += 3)
                    if (p[ix[i - 2]].Z == 0 && p[ix[i - 1]].Z == 0 && p[ix[i]].Z == 0)
                        flat.Add(System.Math.Round(((p[ix[i - 1]] - p[ix[i - 2]]) % (p[ix[i]] - p[ix[i - 2]])).Length() / 2, 6));
                return flat.OrderBy(a => a);
            }
            // The upright triangle crosses the flat one's plane from (-1.5,-1.5) to (1.5,1.5); the flat
            // one holds (0,0) to (2,2) of that line, so the cut runs from its corner to (1.5,1.5) inside it:
            // three pieces round the inner end, none of them empty.
            Assert.Equal(new[] { 2.0, 3, 3 }, Flat(Triangle(new Point3d(-2, -2, -1), new Point3d(2, 2, -1), new Point3d(0, 0, 3))));
            // A cut from (2.5,1) inside to (3,1) on the long edge: four pieces round the inner end that
            // cover the whole triangle.
            Assert.Equal(new[] { 0.25, 0.75, 2, 5 }, Flat(Triangle(new Point3d(2, 1, -1), new Point3d(6, 1, -1), new Point3d(4, 1, 3))));
        }

        [Fact]
        public void TextOfOnlyALineBreakMeasuresAndPicks()
        {
            using (var c = new Canvas())
            {
                // Even a text of only a line break gets a bounding box, 220 high at height 100.
                // Yet a pick at (0,50) inside that box selects nothing.
                var text = new AcMText("\n", new Point3d(0, 0, 0), 100);
                c.AddEntity(text);
                c.Draw();
                var min = new Point3d();
                var max = new Point3d();
                text.GetBoundingBox(ref min, ref max);
                Assert.Equal(220, max.Y - min.Y, 6);
                c.Pick(0, 50);
                Assert.Empty(c.SeleEntityS);
            }
        }

        [Fact]
        public void ABulgedOutlineHatchedWithTypeTwoIsPickedOnItsHatch()
        {
            // Without a context a world unit is 100 pixels: (50, 50) falls at pixel (5100, -4900).
            var pick = new GeometryPick(null, null, 200, 200, false, new Bounds(new Point(4100, -5900), new Point(6100, -3900)));
            // The segment from (100,0) has bulge 0.5, so its edge is an arc. Hatch type 2 fills
            // the outline, and isOK reports that the pick window hit it.
            pick.FillPolyline(new[] { new PolyPoint(0, 0, 0), new PolyPoint(100, 0, 0.5), new PolyPoint(100, 100, 0), new PolyPoint(0, 100, 0) }, 2, 1);
            Assert.True(pick.isOK());
        }
    }
}
