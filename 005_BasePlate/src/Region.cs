/*
 * Holds a triangle mesh as a point list plus triangles that refer to it by index, and subtracts
 * another mesh from it. SplitFaces cuts each triangle along the three side lines of every triangle
 * of the other region, and flags pieces whose CorePoint falls inside that triangle. Flagged pieces
 * are removed at the end. The splitFaces overloads nest from region to triangle to segment, and
 * the breakFace methods build the pieces, creating new points against myPs.
 */
namespace BasePlate
{
	using System;
	using System.Collections.Generic;
	using Grand;

	class Region
	{
		List<Point2d> myPs;
		List<rTriangle> myTs;

		/// <summary>
		/// Copies the points, then rebuilds each triangle by index against the new list, so the
		/// copy holds its own rPoint objects.
		/// </summary>
		public Region(Region r)
		{
			myPs = new List<Point2d>();
			myPs.AddRange(r.myPs);
			myTs = new List<rTriangle>();
			rPoint p1, p2, p3;
			foreach (rTriangle t in r.myTs)
			{
				p1 = new rPoint(myPs, t.Point(0).Index);
				p2 = new rPoint(myPs, t.Point(1).Index);
				p3 = new rPoint(myPs, t.Point(2).Index);
				myTs.Add(new rTriangle(p1, p2, p3));
			}
		}

		/// <summary>
		/// ts holds index triples. With 7 entries the loop builds triangles from ts[0..2] and
		/// ts[3..5] and ignores ts[6].
		/// </summary>
		internal Region(Point2d[] ps, int[] ts)
		{
			myPs = new List<Point2d>();
			myPs.AddRange(ps);
			myTs = new List<rTriangle>();
			rPoint p1, p2, p3;

			for (int i = 2; i < ts.Length; i += 3)
			{
				p1 = new rPoint(myPs, ts[i - 2]);
				p2 = new rPoint(myPs, ts[i - 1]);
				p3 = new rPoint(myPs, ts[i]);
				myTs.Add(new rTriangle(p1, p2, p3));
			}
		}

		public Point2d[] GetPoints()
		{
			if (myPs == null || myPs.Count < 3) return null;

			return myPs.ToArray();
		}

		/// <summary>
		/// Flattens the triangles back into index triples, the inverse of the array constructor;
		/// returns null when there are no triangles.
		/// </summary>
		public int[] GetFaces()
		{
			if (myTs == null || myTs.Count == 0) return null;

			int[] res = new int[myTs.Count * 3];
			int i = 0;
			foreach (var item in myTs)
			{
				res[i++] = item.Point(0).Index;
				res[i++] = item.Point(1).Index;
				res[i++] = item.Point(2).Index;
			}

			return res;
		}

		public void SplitFaces(Region r)
		{
			// RemoveAll runs once, after every triangle of r has cut the list, and drops any piece
			// still flagged Inside.
			foreach (rTriangle f in r.myTs) myTs = splitFaces(myTs, f);
			myTs.RemoveAll(t => t.Inside);
		}

		private List<rTriangle> splitFaces(List<rTriangle> fs, rTriangle f2)
		{
			List<rTriangle> res = new List<rTriangle>();
			foreach (rTriangle f1 in fs)
				res.AddRange(splitFaces(f1, f2));

			return res;
		}

		/// <summary>
		/// Cuts f1 by the lines of f2's three sides in turn, each pass working on the pieces from
		/// the previous one. It does no work when the two bounds miss.
		/// </summary>
		private List<rTriangle> splitFaces(rTriangle f1, rTriangle f2)
		{
			List<rTriangle> fs = new List<rTriangle>();
			fs.Add(f1);
			if (!f1.Bound.Intersect(f2.Bound)) return fs;

			fs = splitFaces(fs, f2.Point(0), f2.Point(1));
			fs = splitFaces(fs, f2.Point(1), f2.Point(2));
			fs = splitFaces(fs, f2.Point(2), f2.Point(0));

			foreach (rTriangle f in fs)
			{
				if (f2.Contains(f.CorePoint)) f.Inside = true;
			}

			return fs;
		}

		/// <summary>
		/// A null from the single-triangle overload means no cut, so that triangle is kept whole.
		/// </summary>
		private List<rTriangle> splitFaces(List<rTriangle> fs, rPoint sp, rPoint ep)
		{
			List<rTriangle> res = new List<rTriangle>();
			rTriangle[] sfaces;

			foreach (rTriangle f in fs)
			{
				sfaces = splitFaces(f, sp, ep);
				if (sfaces != null)
					res.AddRange(sfaces);
				else
					res.Add(f);
			}

			return res;
		}

		/// <summary>
		/// Returns null when the segment's bounds miss the triangle or rLine reports isErr. rLine
		/// receives each vertex's Position relative to l and the segment's extent measured along
		/// l.Vector.
		/// </summary>
		private rTriangle[] splitFaces(rTriangle f1, rPoint sp, rPoint ep)
		{
			if (!new Bound2d(sp.Point, ep.Point).Intersect(f1.Bound)) return null;


			Line2d l = new Line2d(sp.Point, ep.Point);
			int p1 = l.Position(f1.Point(0).Point);
			int p2 = l.Position(f1.Point(1).Point);
			int p3 = l.Position(f1.Point(2).Point);
			
			rLine rl = new rLine(l, l.Vector*(ep.Point-sp.Point), f1, p1, p2, p3);
			if (rl.isErr) return null;

			return splitFace(f1, rl);
		}

		/// <summary>
		/// Picks a break pattern from the pair of end types. Any pair not listed returns null,
		/// which the caller treats as no cut.
		/// </summary>
		private rTriangle[] splitFace(rTriangle face, rLine line)
		{
			if (line.StartType == 1 && line.EndType == 2)
				return breakFaceInTwo(face, line.EndPos, line.EndPoint);

			if (line.StartType == 2 && line.EndType == 1)
				return breakFaceInTwo(face, line.StartPos, line.StartPoint);

			if (line.StartType == 1 && line.EndType == 3)
				return breakFaceInThree(face, line.EndPos, line.StartPoint);

			if (line.StartType == 3 && line.EndType == 1)
				return breakFaceInThree(face, line.StartPos, line.EndPoint);

			if (line.StartType == 2 && line.EndType == 2)
				return breakFaceInThree(face, line.StartPos, line.EndPos, line.StartPoint, line.EndPoint);

			if (line.StartType == 2 && line.EndType == 3)
				return breakFaceInFour(face, line.StartPos, line.EndPos, line.StartPoint);

			if (line.StartType == 3 && line.EndType == 2)
				return breakFaceInFour(face, line.EndPos, line.StartPos, line.EndPoint);

			if (line.StartType == 3 && line.EndType == 3)
			{

				// Each vertex gets |n · (EndPos - vertex)|, with both vectors passed through
				// Normal(). The vertex with the largest value is handed on, with ties going to the
				// third; the end farther from that vertex is passed first.
				Vector2d n = line.StartPos - line.EndPos;
				n = n.Normal();
				double d1 = Math.Abs(n * (line.EndPos - face.Point(0).Point).Normal());
				double d2 = Math.Abs(n * (line.EndPos - face.Point(1).Point).Normal());
				double d3 = Math.Abs(n * (line.EndPos - face.Point(2).Point).Normal());

				int i; Point2d p;

				if (d1 > d2 && d1 > d3)
				{
					i = 1;
					p = face.Point(0).Point;
				}
				else if (d2 > d3 && d2 > d1)
				{
					i = 2;
					p = face.Point(1).Point;
				}
				else
				{
					i = 3;
					p = face.Point(2).Point;
				}

				n = p - line.StartPos;
				if (n.Length() > (p - line.EndPos).Length())
					return breakFaceInFive(face, line.StartPos, line.EndPos, i);
				else
					return breakFaceInFive(face, line.EndPos, line.StartPos, i);
			}

			return null;
		}

		/// <summary>
		/// Cuts from the new point to the vertex opposite it. The two pieces tile the face when the
		/// new point lies on the side running from endPoint to the next vertex in 0, 1, 2 order.
		/// </summary>
		private rTriangle[] breakFaceInTwo(rTriangle face, Point2d newPoint, rPoint endPoint)
		{
			rPoint np1 = new rPoint(myPs, newPoint);
			rTriangle[] fs = new rTriangle[2];

			if (endPoint.Equals(face.Point(0)))
			{
				fs[0] = new rTriangle(face.Point(0), np1, face.Point(2));
				fs[1] = new rTriangle(np1, face.Point(1), face.Point(2));
			}
			else if (endPoint.Equals(face.Point(1)))
			{
				fs[0] = new rTriangle(face.Point(1), np1, face.Point(0));
				fs[1] = new rTriangle(np1, face.Point(2), face.Point(0));
			}
			else
			{
				fs[0] = new rTriangle(face.Point(2), np1, face.Point(1));
				fs[1] = new rTriangle(np1, face.Point(0), face.Point(1));
			}
			return fs;
		}

		/// <summary>
		/// Fans three triangles around the new point, starting at endPoint; they tile the face when
		/// the point lies inside it.
		/// </summary>
		private rTriangle[] breakFaceInThree(rTriangle face, Point2d newPoint, rPoint endPoint)
		{
			rPoint np1 = new rPoint(myPs, newPoint);
			rTriangle[] fs = new rTriangle[3];

			if (endPoint.Equals(face.Point(0)))
			{
				fs[0] = new rTriangle(face.Point(0), face.Point(1), np1);
				fs[1] = new rTriangle(face.Point(1), face.Point(2), np1);
				fs[2] = new rTriangle(face.Point(2), face.Point(0), np1);
			}
			else if (endPoint.Equals(face.Point(1)))
			{
				fs[0] = new rTriangle(face.Point(1), face.Point(2), np1);
				fs[1] = new rTriangle(face.Point(2), face.Point(0), np1);
				fs[2] = new rTriangle(face.Point(0), face.Point(1), np1);
			}
			else
			{
				fs[0] = new rTriangle(face.Point(2), face.Point(0), np1);
				fs[1] = new rTriangle(face.Point(0), face.Point(1), np1);
				fs[2] = new rTriangle(face.Point(1), face.Point(2), np1);
			}

			return fs;
		}

		/// <summary>
		/// The vertex pair names a side. Tiling needs one new point on that side and the other on
		/// the following side, so one piece cuts off the corner between them. Reversing the pair
		/// swaps which new point goes where.
		/// </summary>
		private rTriangle[] breakFaceInThree(rTriangle face, Point2d newPoint1, Point2d newPoint2, rPoint startPoint, rPoint endPoint)
		{
			rTriangle[] fs = new rTriangle[3];
			rPoint p1 = new rPoint(myPs, newPoint1);
			rPoint p2 = new rPoint(myPs, newPoint2);

			if (startPoint.Equals(face.Point(0)) && endPoint.Equals(face.Point(1)))
			{
				fs[0] = new rTriangle(face.Point(0), p1, p2);
				fs[1] = new rTriangle(face.Point(0), p2, face.Point(2));
				fs[2] = new rTriangle(p1, face.Point(1), p2);
			}
			else if (startPoint.Equals(face.Point(1)) && endPoint.Equals(face.Point(0)))
			{
				fs[0] = new rTriangle(face.Point(0), p2, p1);
				fs[1] = new rTriangle(face.Point(0), p1, face.Point(2));
				fs[2] = new rTriangle(p2, face.Point(1), p1);
			}
			else if (startPoint.Equals(face.Point(1)) && endPoint.Equals(face.Point(2)))
			{
				fs[0] = new rTriangle(face.Point(1), p1, p2);
				fs[1] = new rTriangle(face.Point(1), p2, face.Point(0));
				fs[2] = new rTriangle(p1, face.Point(2), p2);
			}
			else if (startPoint.Equals(face.Point(2)) && endPoint.Equals(face.Point(1)))
			{
				fs[0] = new rTriangle(face.Point(1), p2, p1);
				fs[1] = new rTriangle(face.Point(1), p1, face.Point(0));
				fs[2] = new rTriangle(p2, face.Point(2), p1);
			}
			else if (startPoint.Equals(face.Point(2)) && endPoint.Equals(face.Point(0)))
			{
				fs[0] = new rTriangle(face.Point(2), p1, p2);
				fs[1] = new rTriangle(face.Point(2), p2, face.Point(1));
				fs[2] = new rTriangle(p1, face.Point(0), p2);
			}
			else
			{
				fs[0] = new rTriangle(face.Point(2), p2, p1);
				fs[1] = new rTriangle(face.Point(2), p1, face.Point(1));
				fs[2] = new rTriangle(p2, face.Point(0), p1);
			}

			return fs;
		}

		/// <summary>
		/// Fans around the inner point np2, with the side from endPoint to the next vertex split at
		/// np1, giving four pieces.
		/// </summary>
		private rTriangle[] breakFaceInFour(rTriangle face, Point2d newPoint1, Point2d newPoint2, rPoint endPoint)
		{
			rTriangle[] fs = new rTriangle[4];
			rPoint np1 = new rPoint(myPs, newPoint1);
			rPoint np2 = new rPoint(myPs, newPoint2);

			if (endPoint.Equals(face.Point(0)))
			{
				fs[0] = new rTriangle(face.Point(0), np1, np2);
				fs[1] = new rTriangle(np1, face.Point(1), np2);
				fs[2] = new rTriangle(face.Point(1), face.Point(2), np2);
				fs[3] = new rTriangle(face.Point(2), face.Point(0), np2);
			}
			else if (endPoint.Equals(face.Point(1)))
			{
				fs[0] = new rTriangle(face.Point(1), np1, np2);
				fs[1] = new rTriangle(np1, face.Point(2), np2);
				fs[2] = new rTriangle(face.Point(2), face.Point(0), np2);
				fs[3] = new rTriangle(face.Point(0), face.Point(1), np2);
			}
			else
			{
				fs[0] = new rTriangle(face.Point(2), np1, np2);
				fs[1] = new rTriangle(np1, face.Point(0), np2);
				fs[2] = new rTriangle(face.Point(0), face.Point(1), np2);
				fs[3] = new rTriangle(face.Point(1), face.Point(2), np2);
			}

			return fs;
		}

		/// <summary>
		/// linedPoint 1, 2 or 3 names vertex 0, 1 or 2. As splitFace calls it, np2 is the end
		/// nearer that vertex and joins it to the other two vertices. np1 joins those two vertices,
		/// and the middle pieces share the np1–np2 cut.
		/// </summary>
		private rTriangle[] breakFaceInFive(rTriangle face, Point2d newPoint1, Point2d newPoint2, int linedPoint)
		{
			rPoint np1 = new rPoint(myPs, newPoint1);
			rPoint np2 = new rPoint(myPs, newPoint2);
			rTriangle[] fs = new rTriangle[5];

			if (linedPoint == 1)
			{
				fs[0] = new rTriangle(face.Point(1), face.Point(2), np1);
				fs[1] = new rTriangle(face.Point(1), np1, np2);
				fs[2] = new rTriangle(face.Point(2), np2, np1);
				fs[3] = new rTriangle(face.Point(1), np2, face.Point(0));
				fs[4] = new rTriangle(face.Point(2), face.Point(0), np2);
			}
			else if (linedPoint == 2)
			{
				fs[0] = new rTriangle(face.Point(2), face.Point(0), np1);
				fs[1] = new rTriangle(face.Point(2), np1, np2);
				fs[2] = new rTriangle(face.Point(0), np2, np1);
				fs[3] = new rTriangle(face.Point(2), np2, face.Point(1));
				fs[4] = new rTriangle(face.Point(0), face.Point(1), np2);
			}
			else
			{
				fs[0] = new rTriangle(face.Point(0), face.Point(1), np1);
				fs[1] = new rTriangle(face.Point(0), np1, np2);
				fs[2] = new rTriangle(face.Point(1), np2, np1);
				fs[3] = new rTriangle(face.Point(0), np2, face.Point(2));
				fs[4] = new rTriangle(face.Point(1), face.Point(2), np2);
			}

			return fs;
		}
	}
}
