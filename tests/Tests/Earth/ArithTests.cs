/*
 * Tests the generic geometry types in `Earth.Arith`: signed polygon area and point-in-polygon,
 * moving and scaling bounds, and growing an empty bound point by point. It also checks
 * `Earth.API.FileOccupy` on an existing and a deleted file.
 */
using System.IO;
using Earth.Arith;
using Xunit;

namespace Tests.Earth
{
    public class ArithTests
    {
        static Point2<double> P(double x, double y) => new Point2<double>(x, y);

        [Fact]
        public void PolygonAreaAndPointInPolygon()
        {
            var square = new Polygon2<double>(new[] { P(0, 0), P(4, 0), P(4, 4), P(0, 4), P(0, 0) });
            // The closing point repeats the first one and is not counted, leaving four vertices.
            Assert.Equal(4, square.Count);
            Assert.Equal(16, square.Area());
            // The same square traced the other way round gives a negative area.
            Assert.Equal(-16, new Polygon2<double>(new[] { P(0, 0), P(0, 4), P(4, 4), P(4, 0) }).Area());
            // The right triangle with legs 4 and 3 has area 4·3/2 = 6.
            Assert.Equal(6, new Polygon2<double>(new[] { P(0, 0), P(4, 0), P(0, 3) }).Area());
            Assert.Equal(1, square.PointInPolygon(P(2, 2)));
            Assert.Equal(0, square.PointInPolygon(P(5, 2)));
            // `PointInPolygon` returns 1 inside, 0 outside and -1 for a point on an edge.
            Assert.Equal(-1, square.PointInPolygon(P(4, 2)));
            Assert.Equal(16, new Polygon2<int>(new[] { new Point2<int>(0, 0), new Point2<int>(4, 0), new Point2<int>(4, 4), new Point2<int>(0, 4) }).Area());
        }

        [Fact]
        public void BoundMovesByBothParts()
        {
            // Adding the vector shifts both corners: (0,0)-(2,1) becomes (10,20)-(12,21).
            var b = new Bound2<double>(P(0, 0), P(2, 1)) + new Vector2<double>(10, 20);
            Assert.Equal(new[] { 10.0, 20, 12, 21 }, new[] { b.Left, b.Bottom, b.Right, b.Top });
            b = b - new Vector2<double>(10, 20);
            Assert.Equal(new[] { 0.0, 0, 2, 1 }, new[] { b.Left, b.Bottom, b.Right, b.Top });
            // A box of whole numbers scaled by a double stays a box of whole numbers.
            var w = new Bound2<int>(new Point2<int>(1, 2), new Point2<int>(3, 4)) * 2.0;
            Assert.Equal(new[] { 2, 4, 6, 8 }, new[] { w.Left, w.Bottom, w.Right, w.Top });
        }

        [Fact]
        public void BoundInfinityIsEmptyUntilUpdated()
        {
            var b = Bound2<double>.Infinity;
            Assert.True(b.IsEmpty);
            // `Update` widens the bound to take in each point. After (3,-2) and (1,4), Left is 1,
            // Bottom is -2, Right is 3 and Top is 4.
            b.Update(P(3, -2));
            b.Update(P(1, 4));
            Assert.Equal(new[] { 1.0, -2, 3, 4 }, new[] { b.Left, b.Bottom, b.Right, b.Top });
            Assert.False(b.IsEmpty);
        }

        [Fact]
        public void FileOccupyTellsWhetherAFileOpensForWriting()
        {
            var path = Path.GetTempFileName();
            // A temp file that exists and can be written reports false.
            Assert.False(global::Earth.API.FileOccupy(path));
            File.Delete(path);
            // Once the file is deleted, the same path reports true.
            Assert.True(global::Earth.API.FileOccupy(path));
        }
    }
}
