/*
 * Checks the double-precision points, vectors, lines, circles, arcs, segments and 3D matrices,
 * then the float types. Point results are mostly compared with ==. Doubles go through Assert.Equal
 * with a count of decimal places, which rounds both values before comparing.
 */
using System;
using System.Drawing.Drawing2D;
using Grand;
using Xunit;

namespace Tests.Grand
{
    public class GeometryTests
    {
        const double E = 1e-9;

        [Fact]
        public void DoubleGeometry()
        {
            // points and vectors
            var p = new Point2d(1, 0).Rotate(new Point2d(0, 0), Math.PI / 2);
            // Rotating (1,0) by π/2 about the origin gives (0,1).
            Assert.True(p == new Point2d(0, 1));
            // The implicit conversion parses a "(x, y)" string.
            Point2d typed = "(-3.5, -2)";
            Assert.True(typed == new Point2d(-3.5, -2));
            // The angle is reported in [0, 2π), so straight down is 3π/2 rather than −π/2.
            Assert.Equal(3 * Math.PI / 2, new Vector2d(0, -1).Angle(), 9);
            Assert.Equal(new Vector2d(0, 1).X, new Vector2d(1, 0).Rotate90().X);
            Assert.True(Point2d.SlopesEquals(new Point2d(0, 0), new Point2d(2, 2), new Point2d(5, 5)));

            // line ∩ line, line ∩ circle, segment ∩ arc
            var x = new Line2d(new Point2d(0, 0), new Point2d(1, 0)).IntersectPoint(new Line2d(new Point2d(2, -1), new Point2d(2, 1)));
            Assert.True(x == new Point2d(2, 0));
            // The line y = 3 meets the radius-5 circle at x = ±√(25 − 9) = ±4, negative root
            // first.
            var c = new Circle2d(new Point2d(0, 0), 5).IntersectPoint(new Line2d(new Point2d(-10, 3), new Point2d(10, 3)));
            Assert.Equal(2, c.Length);
            Assert.Equal(-4, c[0].X, 9);
            Assert.Equal(4, c[1].X, 9);
            var arc = new Arc2d(new Point2d(0, 0), 0, Math.PI, 5);
            // The segment up the y-axis meets the upper half arc only at (0,5).
            var sa = new SegmentLine2d(0, 0, 0, 10).IntersectPoint(arc);
            Assert.Single(sa);
            Assert.True(sa[0] == new Point2d(0, 5));
            // The segment stops at y = 4, short of radius 5, so there is no hit.
            Assert.Null(new SegmentLine2d(0, 0, 0, 4).IntersectPoint((Linear2d)arc));
            // The arc covers only the upper half, so the nearest point to (1,−10) is an end. (5,0)
            // is √116 away, closer than (−5,0) at √136.
            Assert.True(arc.DistLatelyPoint(new Point2d(1, -10)) == new Point2d(5, 0));

            // arc from bulge: bulge 1 is a half circle to the right of travel
            var a = Arc2d.CreatorArc(new Point2d(0, 0), new Point2d(2, 0), 1).Value;
            Assert.True(a.Circle == new Point2d(1, 0));
            Assert.Equal(1, a.Radius, 9);
            Assert.Equal(Math.PI, a.TotalAngle, 9);
            // Nine points split the half circle into eight steps, so index 4 is its middle,
            // (1,−1).
            var pts = Arc2d.AnalysisArc(new Point2d(0, 0), new Point2d(2, 0), 1, 9);
            Assert.Equal(9, pts.Length);
            Assert.True(pts[4] == new Point2d(1, -1));
            // The bounds span y from −1 to 0 because the arc lies wholly below its chord.
            var b = a.Bounds();
            Assert.Equal(-1, b.Y1, 9);
            Assert.Equal(0, b.Y2, 9);

            // matrices
            var m = Matrax3d.CreateTranslated(new Vector3d(1, 0, 0)) * Matrax3d.CreateRotate(Vector3d.ZAxis, Math.PI / 2);
            Assert.True(m * new Point3d(1, 0, 0) == new Point3d(1, 1, 0));
            // % is the cross product here, and x × y = z.
            Assert.True(new Vector3d(1, 0, 0) % new Vector3d(0, 1, 0) == Vector3d.ZAxis);
        }

        [Fact]
        public void CircleThroughThreePointsAndCircleIntersections()
        {
            // All three points lie on the radius-5 circle about the origin.
            var c = Circle2d.CreatorCircle(new Point2d(0, 5), new Point2d(5, 0), new Point2d(0, -5)).Value;
            Assert.True(c.Circle == new Point2d(0, 0));
            Assert.Equal(5, c.Radius, 9);
            // Collinear points define no circle, so the result is null.
            Assert.Null(Circle2d.CreatorCircle(new Point2d(0, 0), new Point2d(1, 1), new Point2d(2, 2)));
            // Radius-5 circles 6 apart meet at x = 3, with y = ±√(25 − 9) = ±4.
            var two = c.IntersectPoint((Linear2d)new Circle2d(new Point2d(6, 0), 5));
            Assert.Equal(2, two.Length);
            Assert.Equal(3, two[0].X, 9);
            Assert.Equal(8, Math.Abs(two[0].Y - two[1].Y), 9);
        }

        [Fact]
        public void SegmentsMeetOnlyWithinTheirEnds()
        {
            var s = new SegmentLine2d(0, 0, 10, 0);
            Assert.Equal(LineRange.In, s.isIntersect(new SegmentLine2d(5, -5, 5, 5)));
            Assert.Equal(LineRange.Out, s.isIntersect(new SegmentLine2d(15, -5, 15, 5)));
            // The second argument is a tolerance: a rise of 5 over 50 passes, while a rise of 20
            // over 50 fails.
            Assert.True(s.isParallel(new SegmentLine2d(0, 100, 50, 105), 10));
            Assert.False(s.isParallel(new SegmentLine2d(0, 100, 50, 120), 10));
            // A point before the start clamps to the endpoint, while (3,4) projects onto (3,0).
            Assert.True(s.DistLatelyPoint(new Point2d(-3, 4)) == new Point2d(0, 0));
            Assert.True(s.DistLatelyPoint(new Point2d(3, 4)) == new Point2d(3, 0));
        }

        [Fact]
        public void Point3dEqualsUsesTolerance()
        {
            // A difference of 1e-12 is within tolerance, while a full unit is not.
            Assert.True(new Point3d(1, 2, 3).Equals(new Point3d(1, 2, 3 + 1e-12)));
            Assert.False(new Point3d(1, 2, 3).Equals(new Point3d(1, 2, 4)));
        }

        [Fact]
        public void FloatGeometry()
        {
            var bd = new Boundf(new Pointf(0, 0), new Pointf(1, 1));
            // The nearest corner (1,1) lies √2 ≈ 1.414 from the disc centre. Radius 1.5 reaches
            // past it and crosses (2), while 1.2 falls short (0).
            Assert.Equal(2, bd.IntersectDisc(new Pointf(2, 2), 1.5f));
            Assert.Equal(0, bd.IntersectDisc(new Pointf(2, 2), 1.2f));

            var arc = new Arcf(new Pointf(0, 0), new Pointf(2, 0), 1f);
            Assert.Equal(1f, arc.Center.X, 5);
            Assert.Equal(1f, arc.Radius, 5);
            Assert.Equal(1.0, arc.GetBulge(), 5);

            var two = new Circlef(new Pointf(0, 0), 5).Intersections(new Circlef(new Pointf(6, 0), 5));
            Assert.Equal(3f, two[0].X, 4);
            Assert.Equal(8f, Math.Abs(two[0].Y - two[1].Y), 4);
            Assert.Equal(-2f, new Circlef(new Pointf(0, 0), 2).Intersections(new Circlef(new Pointf(3, 0), 5))[0].X, 4);

            // From (5,0) to a radius-3 circle, the tangent points are at x = r²/d = 9/5 = 1.8 and
            // y = ±3·4/5 = ±2.4.
            var tg = new Circlef(new Pointf(0, 0), 3).Tangent(new Pointf(5, 0));
            Assert.Equal(2, tg.Length);
            Assert.Equal(1.8f, tg[0].X, 4);
            Assert.Equal(2.4f, Math.Abs(tg[0].Y), 4);
            Assert.Null(new Circlef(new Pointf(0, 0), 3).Tangent(new Pointf(1, 0)));

            // As asserted, x' = M11·x + M12·y + M31 and y' = M21·x + M22·y + M32, so (1,0) maps to
            // (10, 1).
            var m = new MatrixF { M11 = 0, M12 = -1, M21 = 1, M22 = 0, M31 = 10, M32 = 0 };
            var p = m * new Pointf(1, 0);
            Assert.Equal(10f, p.X, 5);
            Assert.Equal(1f, p.Y, 5);

            // Bulge 1 from (0,0) to (2,0) is a half circle of radius 1, so the bounds are 2 wide
            // and 1 high.
            using (var path = VertexF.CreatePath(new[] { new VertexF(new Pointf(0, 0), 1f), new VertexF(2f, 0f) }))
            {
                var r = path.GetBounds();
                Assert.Equal(0f, r.Left, 3);
                Assert.Equal(2f, r.Right, 3);
                Assert.Equal(1f, r.Height, 3);
            }
        }
    }
}
