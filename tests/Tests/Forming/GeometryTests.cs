/*
 * Checks the float geometry types (circles, bulge arcs, line and arc intersection, boxes), figure
 * cloning, the binary stream and the shape font reader. Each test builds its inputs inline and
 * asserts exact or near results. Near compares floats within 0.001, which absorbs single-precision
 * rounding in derived values such as tangent points and arc centres. Tests that touch disk write a
 * temporary file, read it back through the type under test and delete it, then check what a reader
 * returns once the file is gone.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Forming;
using Xunit;

namespace Tests.FormingCanvas
{
    public class GeometryTests
    {
        /// <summary>
        /// The tolerance is absolute, not relative: 2.0005 against 2 passes, while 0.0005 against
        /// 0.002 fails.
        /// </summary>
        static void Near(float expected, float actual)
        {
            Assert.True(Math.Abs(expected - actual) < 1e-3, expected + " != " + actual);
        }

        [Fact]
        public void TangentPointsTouchTheCircleAtRightAngles()
        {
            var circle = new Circlef(new Pointf(0, 0), 5);
            var pt = new Pointf(10, 0);
            // For centre (0,0), radius 5 and point (10,0), the tangent points lie at x = r²/d =
            // 25/10 = 2.5 and y = ±√(25 − 6.25) ≈ ±4.33.
            var ts = circle.Tangent(pt);
            Assert.Equal(2, ts.Length);
            foreach (var t in ts)
            {
                Near(5, (t - circle.Center).Length());
                // Tests perpendicularity: the product of the radius vector and the segment out to
                // the external point is compared against zero.
                Near(0, (t - circle.Center) * (pt - t));
            }
            // (3,0) lies inside the radius-5 circle, so no tangent exists and the result is null
            // rather than an empty array.
            Assert.Null(circle.Tangent(new Pointf(3, 0)));
            // A small circle touching a larger one from inside meets it on its far side.
            Assert.Equal(new Pointf(-2, 0), new Circlef(new Pointf(0, 0), 2).Intersections(new Circlef(new Pointf(3, 0), 5)).Single());
        }

        [Fact]
        public void BulgeArcsTurnCounterClockwiseFromStartToEnd()
        {
            // Bulge 0.41421356 is tan(π/8), so the sweep is 4·atan(bulge) = π/2. The chord of 2
            // then gives radius 1/sin(π/4) = √2 and centre (1, 1).
            var arc = new Arcf(new Pointf(0, 0), new Pointf(2, 0), 0.41421356f);
            Near(1, arc.Center.X);
            Near(1, arc.Center.Y);
            Near((float)Math.PI / 2, arc.TotalAngle);
            // The midpoint lies one radius below the centre, at 1 − √2 ≈ −0.414, so the arc bows
            // to the negative-y side of its chord.
            Near(1 - (float)Math.Sqrt(2), arc.MidPoint.Y);
        }

        [Fact]
        public void ALineMeetsAnArcOnlyWithinTheArcsSpan()
        {
            var quarter = new ArcLine(new Pointf(0, 0), 10, 0, (float)Math.PI / 2);
            // The line y = 5 meets the full circle at x = ±√(100 − 25) = ±8.66. Only the positive
            // root lies in the first-quadrant span, so Single succeeds.
            var hit = quarter.Intersect(new SLine(new Pointf(-20, 5), new Pointf(20, 5))).Single();
            Near(8.660254f, hit.X);
            // This segment does contain a point of the full circle, (−√19, 9) ≈ (−4.36, 9). That
            // point lies in the second quadrant, outside the arc, so the result is null.
            Assert.Null(quarter.Intersect(new SLine(new Pointf(-20, 9), new Pointf(-1, 9))));
            var left = new ArcLine(new Pointf(0, 0), 2, (float)Math.PI / 2, (float)Math.PI * 3 / 2);
            // The circles of radius 2 at the origin and radius 5 at (3,0) touch internally at
            // (−2,0). Both arcs span π/2 to 3π/2 about their own centres, which includes that
            // point.
            Assert.Equal(new Pointf(-2, 0), left.Intersect(new ArcLine(new Pointf(3, 0), 5, (float)Math.PI / 2, (float)Math.PI * 3 / 2)).Single());
            var cross = new SLine(new Pointf(0, 0), new Pointf(10, 10)).Intersect(new SLine(new Pointf(0, 10), new Pointf(10, 0)));
            Assert.Equal(new Pointf(5, 5), cross.Single());
        }

        [Fact]
        public void ArcsAndCirclesAgainstABoxAreInsideCrossingOrApart()
        {
            // Result codes as asserted here: 1 when the curve lies wholly inside the box, 2 when
            // it crosses an edge, and 0 when no part of the curve is in the box.
            var box = new Boundf(new Pointf(-20, -20), new Pointf(20, 20));
            var arc = new Arcf(new Pointf(0, 0), 10, 0, (float)Math.PI / 2);
            Assert.Equal(1, box.Intersect(arc));
            // The arc's ends (10,0) and (0,10) lie outside this box, but its midpoint (7.07, 7.07)
            // lies inside, so the arc crosses.
            Assert.Equal(2, new Boundf(new Pointf(5, 5), new Pointf(20, 20)).Intersect(arc));
            Assert.Equal(0, new Boundf(new Pointf(-20, -20), new Pointf(-5, -5)).Intersect(arc));
            // A radius-100 circle encloses the 40×40 box, so its curve never enters it and the
            // code is 0.
            Assert.Equal(0, new Circlef(new Pointf(0, 0), 100).Intersect(box));
            // Radius 25 exceeds the edge distance of 20 but not the corner distance √800 ≈ 28.3,
            // so the circle cuts the edges.
            Assert.Equal(2, new Circlef(new Pointf(0, 0), 25).Intersect(box));
            Assert.Equal(1, new Circlef(new Pointf(0, 0), 15).Intersect(box));
        }

        [Fact]
        public void FiguresCopyThroughTheirStream()
        {
            // The layer is set with surrounding spaces, and the clone reports it trimmed.
            var line = new fLine(new Pointf(1, 2), new Pointf(3, 4)) { Layer = " 钢筋 ", Color = System.Drawing.Color.Red };
            var copy = (fLine)line.Clone();
            Assert.Equal(line.End, copy.End);
            Assert.Equal("钢筋", copy.Layer);
            // Colours are compared by ARGB because Color.Equals also compares whether a colour is
            // named.
            Assert.Equal(System.Drawing.Color.Red.ToArgb(), copy.Color.ToArgb());
            // Sets a newline, a non-ASCII symbol and each optional property to a non-default
            // value, so a field dropped during cloning shows up.
            var text = new fText(new Pointf(5, 6), "N1 Φ12@200\n2", 3.5f) { Angle = 1, Xscale = 0.7f, Alignment = 5 };
            var t = (fText)text.Clone();
            // Object arrays compare each boxed value with Equals, so the literal types (float,
            // int) must match the property types.
            Assert.Equal(new object[] { text.Point, text.Text, 3.5f, 1f, 0.7f, 5 }, new object[] { t.Point, t.Text, t.Height, t.Angle, t.Xscale, t.Alignment });
        }

        [Fact]
        public void StreamsSaveAndReopenAndRejectBadCounts()
        {
            // GetTempFileName creates an empty file, and Save writes over it.
            var path = Path.GetTempFileName();
            var s = new FStream();
            s.WString("ab钢");
            s.WVertexFs(new[] { new VertexF(new Pointf(1, 2), 0.5f) });
            s.Save(path);
            var r = FStream.Open(path);
            // Values are read back in the order they were written.
            Assert.Equal("ab钢", r.RString());
            Assert.Equal(0.5f, r.RVertexFs().Single().Bulge);
            File.Delete(path);
            // Once the file is deleted, Open returns null instead of throwing.
            Assert.Null(FStream.Open(path));
            // Four bytes hold a count of 40 with no payload behind them, and each reader must
            // reject the over-long count.
            var bad = new FStream(BitConverter.GetBytes(40));
            Assert.Throws<InvalidDataException>(() => bad.RString());
            // Rewinds so the vertex reader sees the same count prefix.
            bad.Position = 0;
            Assert.Throws<InvalidDataException>(() => bad.RVertexFs());
        }

        [Fact]
        public void ShapeFontsPlotTheirCharactersAndAMissingFileIsEmpty()
        {
            // Builds a minimal shape file in memory: a header, three ushorts, an index, then the
            // definitions in index order.
            var shx = new List<byte>(Encoding.ASCII.GetBytes("AutoCAD-86 shapes 1.0\r\n\x1a"));
            byte[] info = { (byte)'T', 0, 10, 2, 0, 0 }, a = { (byte)'A', 0, 1, 0xA4, 2, 0x80, 0 };
            foreach (int v in new[] { 0, 65, 2 }) shx.AddRange(BitConverter.GetBytes((ushort)v));
            // Each index entry pairs a shape number with its definition's byte length, in the same
            // order the definitions are appended below.
            foreach (var e in new[] { Tuple.Create(0, info), Tuple.Create(65, a) })
            {
                shx.AddRange(BitConverter.GetBytes((ushort)e.Item1));
                shx.AddRange(BitConverter.GetBytes((ushort)e.Item2.Length));
            }
            shx.AddRange(info);
            shx.AddRange(a);
            var path = Path.GetTempFileName();
            File.WriteAllBytes(path, shx.ToArray());
            var font = new Fonts.ShxFont(path);
            File.Delete(path);
            Assert.Equal(10, font.GetHeight());
            Pointf end;
            var strokes = font.GetShape('A').GetPath(false, out end).ToGraphicsPath().GetBounds();
            // The pen finishes at (8,10), while the drawn bounds are a zero-width rectangle from
            // (0,0) to (0,10).
            Assert.Equal(new Pointf(8, 10), end);
            Assert.Equal(new System.Drawing.RectangleF(0, 0, 0, 10), strokes);
            // The file was deleted above, so the font loads as empty and the lookup gives null
            // instead of throwing.
            Assert.Null(new Fonts.ShxFont(path).GetShape('A'));
            // A big font's 'A' draws subshape 1, a 10-unit diagonal, at origin (5, 2) with width 40
            // of the font's 20 and height 5 of its 10.
            var big = new List<byte>(Encoding.ASCII.GetBytes("AutoCAD-86 bigfont 1.0\r\n\x1a"));
            byte[][] defs = { new byte[] { 0, 10, 0, 0, 20, 0 }, new byte[] { 0, 0xA2, 0 }, new byte[] { 0, 7, 0, 0, 1, 5, 2, 40, 5, 0 } };
            foreach (int v in new[] { 3, 0, 0 }) big.AddRange(BitConverter.GetBytes((ushort)v));
            // Each big-font index entry takes 8 bytes (ushort number, ushort length, uint offset).
            // The first definition therefore starts right after the header, the three ushorts and
            // the full index.
            uint at = (uint)(big.Count + 8 * defs.Length);
            for (int i = 0; i < defs.Length; i++)
            {
                // The entries are numbered 0, 1 and 65 ('A'), and at advances by each definition's
                // length.
                big.AddRange(BitConverter.GetBytes((ushort)new[] { 0, 1, 65 }[i]));
                big.AddRange(BitConverter.GetBytes((ushort)defs[i].Length));
                big.AddRange(BitConverter.GetBytes(at));
                at += (uint)defs[i].Length;
            }
            foreach (var d in defs) big.AddRange(d);
            File.WriteAllBytes(path, big.ToArray());
            var bigfont = new Fonts.ShxFont(path);
            File.Delete(path);
            Assert.Equal(new System.Drawing.RectangleF(5, 2, 20, 5), bigfont.GetShape('A').GetPath(false, out end).ToGraphicsPath().GetBounds());
            // Reads the font file from a Fonts folder beside the test binaries, so the build must
            // place it there.
            var shipped = new Fonts.ShxFont(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Fonts", "Tssdeng.shx"));
            Assert.NotNull(shipped.GetShape('A'));
        }
    }
}
