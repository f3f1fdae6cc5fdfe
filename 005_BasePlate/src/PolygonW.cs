/*
 * Splits two closed polygons where their edges cross, then labels their vertices against each
 * other. Each polygon becomes a circular doubly linked ring of Edge nodes. Merge walks B's ring,
 * and IntersectEdge inserts the crossing points into both rings. CheShi then runs PointInPolygon
 * on each vertex still at State 0, testing it against the other polygon's original point list.
 */
namespace BasePlate
{
	using System.Collections.Generic;
	using Grand;

	class PolygonW
	{
		/// <summary>
		/// Ring node for the span from Start to Next.Start. State starts at 0, and CheShi
		/// overwrites it with a PointInPolygon result; inserted split vertices carry -1.
		/// </summary>
		class Edge
		{
			public Point2d Start;
			public Edge Prev;
			public Edge Next;

			public Vector2d N;

			public int State;

			public Edge(Point2d pt, Edge p, Edge n)
			{
				Start = pt;
				Prev = p;
				Next = n;
				State = 0;
			}

			/// <summary>
			/// Splits e at pt by linking this node in right after e. It copies e's N because both
			/// pieces lie on one line, and State -1 keeps CheShi from relabelling it.
			/// </summary>
			public Edge(Point2d pt, Edge e)
			{
				Start = pt;
				Prev = e;
				Next = e.Next;
				State = -1;
				N = e.N;
				e.Next.Prev = this;
				e.Next = this;
			}

			public void SetVector()
			{
				N = (Next.Start - Start).Normal();
			}

			public Point2d End { get { return Next.Start; } }

			public double Lenght { get { return N * (End - Start); } }
		}

		class IntPoint : System.IEquatable<IntPoint>
		{
			public Point2d Point;
			public Edge E;
			public double D;

			public IntPoint(Point2d pt, Edge e, double d)
			{
				Point = pt;
				E = e;
				D = d;
			}

			public bool Equals(IntPoint pt)
			{
				return System.Math.Abs(pt.D - D) < 1e-10;
			}
		}

		Edge[] Edges;

		private PolygonW(IList<Point2d> pts)
		{
			Edges = new Edge[pts.Count];
			Edges[0] = new Edge(pts[0], null, null);
			Edge p = Edges[0];
			for (int i = 1; i < pts.Count; i++)
			{
				Edges[i] = new Edge(pts[i], p, null);
				p.Next = Edges[i];
				p = Edges[i];
			}
			p.Next = Edges[0];
			Edges[0].Prev = p;

			for (int i = 0; i < pts.Count; i++)
				Edges[i].SetVector();
		}

		/// <summary>
		/// Sign with a 1e-10 dead band: 5e-11 gives 0, -2e-10 gives -1.
		/// </summary>
		private static int THREE(double d)
		{
			if (d > 1e-10) return 1;
			if (d < -1e-10) return -1;
			return 0;
		}

		/// <summary>
		/// Returns the signs of b's endpoint offsets from the line through a, measured along N
		/// turned 90 degrees; v keeps the raw offsets.
		/// </summary>
		private static System.Tuple<int, int> Intersect(Edge a, Edge b, out Vector2d v)
		{
			Vector2d n = a.N.Rotate90();
			double d = n * (b.Start - a.Start);
			double e = n * (b.End - a.Start);
			System.Tuple<int, int> res = new System.Tuple<int, int>(THREE(d), THREE(e));
			v = new Vector2d(d, e);
			return res;
		}

		private static bool Gong(Edge a, Edge b)
		{
			Vector2d n = a.N.Rotate90();
			return THREE(n * (b.Start - a.Start)) == 0 && THREE(n * (b.End - a.Start)) == 0;
		}

		/// <summary>
		/// Returns where a meets b, with D its position along b, or null. A vertex of a lying on b
		/// comes back with E null, so only b is split; a proper crossing comes back with E = a, so
		/// a is split too. Offsets v = (2, -6) put the crossing 2 / 8 = 0.25 of the way along a.
		/// </summary>
		private static IntPoint IntersectEdgeAndEdge(Edge a, Edge b)
		{
			Vector2d v;
			System.Tuple<int, int> res = Intersect(a, b, out v);
			if (res.Item1 == 0 || res.Item2 == 0 || res.Item1 == res.Item2)
				return null;

			res = Intersect(b, a, out v);
			if (res.Item1 == res.Item2)
				return null;

			// a.Prev already reports this shared vertex as its own end, unless a.Prev lies along b
			// and was rejected; only in that case does this branch report it.
			if (res.Item1 == 0)
			{
				double d = b.N * (a.Start - b.Start);
				if (d >= 0 && d <= b.Lenght && Gong(a.Prev, b))
					return new IntPoint(a.Start, null, d);
			}
			else if (res.Item2 == 0)
			{
				double d1 = b.N * (a.End - b.Start);
				if (d1 >= 0 && d1 <= b.Lenght) 
					return new IntPoint(a.End, null, d1);
			}
			else
			{
				double d2 = v.X / (v.X - v.Y);
				Point2d pt = a.Start + (a.End - a.Start) * d2;
				d2 = b.N * (pt - b.Start);
				if (d2 >= 0 && d2 <= b.Lenght)
					return new IntPoint(pt, a, d2);
			}

			return null;
		}

		/// <summary>
		/// Sorts the crossings with p by D and threads them into e's ring one after another. e ends
		/// on the last inserted piece, so the caller's e.Next step moves past all the new pieces.
		/// </summary>
		private static void IntersectEdge(PolygonW p, ref Edge e)
		{
			List<IntPoint> pts = new List<IntPoint>();
			Edge e1 = p.Edges[0];
			IntPoint ip;
			do 
			{
				ip = IntersectEdgeAndEdge(e1, e);
				if (ip != null) pts.Add(ip);
				e1 = e1.Next;
			} while (!e1.Equals(p.Edges[0]));
			if (pts.Count == 0) return;

			pts.Sort((a, b) => a.D.CompareTo(b.D));
			Edge newEdge;
			foreach (var pt in pts)
			{
				newEdge = new Edge(pt.Point, e);
				e = newEdge;
				if (pt.E != null)
					new Edge(pt.Point, pt.E);
			}
		}

		public static int Merge(IList<Point2d> ptsA, IList<Point2d> ptsB)
		{
			PolygonW pA = new PolygonW(ptsA);
			PolygonW pB = new PolygonW(ptsB);

			Edge e1 = pB.Edges[0];
			do
			{
				IntersectEdge(pA, ref e1);
				e1 = e1.Next;
			} while (!e1.Equals(pB.Edges[0]));

			CheShi(pA, ptsB);
			CheShi(pB, ptsA);
			return 0;
		}

		private static void CheShi(PolygonW Poly, IList<Point2d> path)
		{
			Edge e1 = Poly.Edges[0];
			do
			{
				if (e1.State == 0)
					e1.State = PointInPolygon(e1.Start, path);
				e1 = e1.Next;
			} while (!e1.Equals(Poly.Edges[0]));
		}

		/// <summary>
		/// Parity test that returns 1 inside, 0 outside and -1 on a vertex or edge; fewer than 3
		/// points give 0. For the square (0,0),(2,0),(2,2),(0,2) and pt (1,1), only the side at x =
		/// 2 toggles result, giving 1.
		/// </summary>
		private static int PointInPolygon(Point2d pt, IList<Point2d> path)
		{
			int result = 0;
			int cnt = path.Count;
			if (cnt < 3) return 0;
			Point2d ip = path[0];
			for (int i = 1; i <= cnt; ++i)
			{
				Point2d ipNext = (i == cnt ? path[0] : path[i]);
				if (ipNext.Y == pt.Y)
				{
					if ((ipNext.X == pt.X) || (ip.Y == pt.Y &&
					  ((ipNext.X > pt.X) == (ip.X < pt.X))))
						return -1;
				}
				if ((ip.Y < pt.Y) != (ipNext.Y < pt.Y))
				{
					if (ip.X >= pt.X)
					{
						if (ipNext.X > pt.X) result = 1 - result;
						else
						{
							double d = CrossProd(ip, ipNext, pt);
							if (d == 0) return -1;
							if ((d > 0) == (ipNext.Y > ip.Y)) result = 1 - result;
						}
					}
					else
					{
						if (ipNext.X > pt.X)
						{
							double d = CrossProd(ip, ipNext, pt);
							if (d == 0) return -1;
							if ((d > 0) == (ipNext.Y > ip.Y)) result = 1 - result;
						}
					}
				}
				ip = ipNext;
			}
			return result;
		}

		/// <summary>
		/// Cross product of p1 - p3 and p2 - p3; it is zero when the three points are collinear.
		/// </summary>
		private static double CrossProd(Point2d p1, Point2d p2, Point2d p3)
		{
			return (double)(p1.X - p3.X) * (p2.Y - p3.Y) -
	(double)(p2.X - p3.X) * (p1.Y - p3.Y);
		}
	}
}
