/*
 * Builds a planar graph from segments. Endpoints snap to existing points, and crossings split both
 * the new and the old lines. Collinear overlaps are merged into consecutive pieces along the new
 * line.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;
namespace BasePlate
{
	class NPointS
	{
		public List<NPoint> Points;
		public List<NLine> Lines;
		
		NPoint AddPoint(Point2d pt)
		{
			// The first stored point within TOL on both axes wins, so (4,-3) snaps onto (0,0).
			for(int i = 0; i < Points.Count; i++)
			{
				//点已经存在;
				if(EqualPoint(pt, Points[i].Point))return Points[i];
			}
			NPoint npt = new NPoint(pt);
			Points.Add(npt);
			return npt;
		}
		
		//相等，则返回true;
		bool EqualPoint(Point2d sp, Point2d ep)
		{
			Vector2d v = ep - sp;
			// A per-axis box test rather than a distance: an offset of (4,4), about 5.66 long,
			// still counts as equal.
			if(Math.Abs(v.X) < NPoint.TOL && Math.Abs(v.Y) < NPoint.TOL)return true;
			
			return false;
		}
		
		public void AddLine(Point2d sp, Point2d ep)
		{
			// Segments shorter than TOL on both axes are dropped.
			if(EqualPoint(sp, ep))return;
			NPoint ps = AddPoint(sp);
			NPoint pe = AddPoint(ep);
			// The constructor links ps and pe at once, so every later branch that discards lx
			// calls Separate first.
			NLine lx = new NLine(ps, pe);
			Bound2d bd = lx.Bound;
			
			Point2d pt = new Point2d();
			for(int i = 0; i < Lines.Count; i++)
			{
				NLine lx2 = Lines[i];
				//有重叠的部分;
				if(bd.Intersect(lx2.Bound))
				{
					// The existing line receives the new one as its argument, so case 2 means an
					// end of lx2 lies on lx and case 3 means an end of lx lies on lx2.
					int r = lx2.Intersect(lx, ref pt);
					if(r == 0)continue;
					//有交点;
					NPoint pm = AddPoint(pt);
					//叉叉;
					if(r == 1)
					{
						//分离;
						lx2.Separate();
						lx.Separate();
						
						Lines[i] = new NLine(lx2.SP, pm);
						Lines.Add(new NLine(pm, lx2.EP));
						
						// Each half is re-added recursively, which handles any further crossings;
						// pt snaps onto pm through AddPoint.
						AddLine(sp, pt);
						AddLine(pt, ep);
						return;
					}
					//在另一个线段上，进行线段相割，然后分割两段，在分别进行处理
					if(r == 2)
					{
						lx.Separate();
						AddLine(sp, pt);
						AddLine(pt, ep);
						return;
					}
					//分割其中一条线;
					if(r == 3)
					{
						lx2.Separate();
						Lines[i] = new NLine(lx2.SP, pm);
						Lines.Add(new NLine(pm, lx2.EP));
					}
				}
			}
			
			// The bounding-box test and a same-direction collinear overlap select the lines to
			// merge.
			List<NLine> remove = Lines.Where(k=>bd.Intersect(k.Bound)&&lx.Coincide(k)).ToList();
			
			if(remove.Count == 0)
			{
				Lines.Add(lx);
				return;
			}
			lx.Separate();
			//有重合的部分
			List<NPoint> plist = new List<NPoint>();
			plist.Add(lx.SP);
			plist.Add(lx.EP);
			List<NPoint> plist2 = plist;
			for(int i = 0; i < remove.Count; i++)
			{
				Lines.Remove(remove[i]);
				remove[i].Separate();
				plist2.Add(remove[i].SP);
				plist2.Add(remove[i].EP);
			}
			// The collinear endpoints are ordered along lx and joined into consecutive lines.
			Point2d o = lx.SP.Point;
			Vector2d d = lx.EP.Point - o;
			// Orders all endpoints by projection along lx. With lx from 0 to 100 and an existing
			// line from 50 to 150, this gives 0,50,100,150 and builds 0-50, 50-100 and 100-150.
			List<NPoint> sorted = plist2.OrderBy(k => (k.Point - o) * d).ToList();
			NPoint last = sorted[0];
			for(int i = 1; i < sorted.Count; i++)
			{
				// Skips repeats of the same object or points within TOL, so no zero-length lines
				// are added.
				if(sorted[i] == last || EqualPoint(last.Point, sorted[i].Point))continue;
				Lines.Add(new NLine(last, sorted[i]));
				last = sorted[i];
			}
		}
		
		public NPointS()
		{
			Points = new List<NPoint>();
			Lines = new List<NLine>();
		}
	}
}
