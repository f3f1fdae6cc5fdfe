/*
 * Tess collects contours built by Contour.Creator and drops null results. Edge here is a plain
 * doubly linked vertex node with X and Y shortcuts, separate from the Edge nested in PolygonW.
 */
namespace BasePlate
{
	using System.Collections.Generic;
	using Grand;

	class Tess
	{
		List<Contour> mContours;

		public void AddContour(IList<Point2d> pts)
		{
			Contour ct = Contour.Creator(pts);
			if (ct != null) mContours.Add(ct);
		}

		public Tess()
		{
			mContours = new List<Contour>();
		}
	}

	class Edge
	{
		public Point2d Point;
		public Edge Prev;
		public Edge Next;

		public Edge(Point2d pt, Edge prev, Edge next)
		{
			Point = pt;
			Prev = prev;
			Next = next;
		}

		public double X { get { return Point.X; } }

		public double Y { get { return Point.Y; } }
	}
}
