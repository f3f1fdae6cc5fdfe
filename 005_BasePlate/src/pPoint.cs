/*
 * Points keep a list of edges. pEdge orders its ends so sp is the higher point, with ties going to
 * the larger X, and adds itself only to sp's list. For example, (0,1) and (3,1) give sp (3,1).
 */
namespace BasePlate
{
	using System.Collections.Generic;
	using Grand;

	class pPoint
	{
		public Point2d Pt;
		public List<pEdge> edge_list;

		public pPoint(double x, double y)
		{
			edge_list = new List<pEdge>();
			Pt = new Point2d(x, y);
		}

		public pPoint(Point2d pt)
		{
			edge_list = new List<pEdge>();
			Pt = pt;
		}

		public double X { get { return Pt.X; } }

		public double Y { get { return Pt.Y; } }
	}

	class pEdge
	{
		public pPoint sp;
		public pPoint ep;

		public pEdge(pPoint p1, pPoint p2)
		{
			if (p1.Y > p2.Y || (p1.Y == p2.Y && p1.X > p2.X))
			{
				sp = p1;
				ep = p2;
			}
			else
			{
				sp = p2;
				ep = p1;
			}
			sp.edge_list.Add(this);
		}
	}
}
