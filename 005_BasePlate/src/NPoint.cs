/*
 * A graph node: a position, its neighbours with their direction angles, and a projection scratch
 * value Dit. TOL is the shared snapping distance.
 */
using System;
using System.Collections.Generic;
using Grand;
namespace BasePlate
{
	class NPoint
	{
		public Point2d	Point;
		public List<Node>	Lower;
		public double	Dit;
		static public double	TOL = 5;//安全距离;

		
		public NPoint(Point2d pt)
		{
			Lower = new List<Node>();
			Point = pt;
		}

		public void Add(NPoint pt)
		{
			for(int i = 0; i < Lower.Count; i++)
			{
				// Compares by reference, since NPoint has no Equals override, so each neighbour
				// object is listed once.
				if(Lower[i].Point.Equals(pt))return ;
			}
			double a = (pt.Point-Point).Angle();
			Lower.Add(new Node(a, pt));
			
		}
		
		public void Separate(NPoint pt)
		{
			for(int i = 0; i < Lower.Count; i++)
			{
				// The i-- re-checks the slot that the removal shifted down, so every link to pt is
				// removed.
				if(Lower[i].Point.Equals(pt))Lower.RemoveAt(i--);
			}
		}
	}
	
	class Node
	{
		public double	Angle;
		public NPoint Point;
		
		public Node(double a, NPoint pt)
		{
			Angle = a;
			Point = pt;
		}
	}
	
}
