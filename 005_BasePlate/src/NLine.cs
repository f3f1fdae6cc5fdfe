/*
 * A segment between two shared NPoint nodes, with N as the direction from start to end. The
 * constructor links the two ends into each other's neighbour lists. Coincide detects collinear
 * overlap, and Intersect sorts crossings into cases, both within NPoint.TOL. NPointS uses these to
 * split and merge segments.
 */
using System;
using System.Linq;
using Grand;
namespace BasePlate
{
	class NLine
	{
		public NPoint SP;
		public NPoint EP;
		public Vector2d N;
		
		
		public NLine(NPoint sp, NPoint ep)
		{
			SP = sp;
			EP = ep;
			// Every projection below treats N as a unit vector, so N*v is a distance along the
			// line.
			N = (ep.Point-sp.Point).Normal();
			// Links each end to the other. Add ignores a link that already exists.
			SP.Add(EP);
			EP.Add(SP);
			SetDit();
		}
		
		public Bound2d Bound
		{
			get
			{
				return new Bound2d(SP.Point, EP.Point);
			}
		}
		
		public void SetDit()
		{
			SP.Dit = 0.0;
			// EP.Dit becomes the line length: from (0,0) to (3,4) it is 5.
			EP.Dit = N*(EP.Point - SP.Point);
		}
		public void Separate()
		{
			SP.Separate(EP);
			EP.Separate(SP);
		}
		
		
		//判断是否重合;
		public bool Coincide(NLine lx)
		{
			// Only nearly parallel lines pointing the same way pass; a reversed copy, with a dot
			// product of -1, is rejected here.
			if(N*lx.N <= 0.9999)return false;
			Vector2d N2 = N.Rotate90();
			// Both ends of lx must lie within TOL of this line extended without limit.
			if(Math.Abs(N2*(lx.SP.Point - SP.Point)) > NPoint.TOL)return false;
			if(Math.Abs(N2*(lx.EP.Point - SP.Point)) > NPoint.TOL)return false;
			
			// The projections are also stored in lx's points' Dit as a side effect.
			double d1 = lx.SP.Dit = N*(lx.SP.Point - SP.Point);
			double d2 = lx.EP.Dit = N*(lx.EP.Point - SP.Point);
			
			// Sorted so d1..d2 is lx's extent along N. Its overlap with 0..length of this line must exceed TOL:
			// 98..150 against 0..100 gives 98 > 95, so no overlap.
			if(d1 > d2)
			{
				double d = d1;d1 = d2;d2 = d;
			}
			//d1与d2呈正序;
			if(Math.Max(d1, 0.0) > Math.Min(d2, N*(EP.Point - SP.Point)) - NPoint.TOL)return false;
			
			return true;
		}
		
		int getdist(double v)
		{
			// A sign with a dead band of TOL: 3 gives 0, and -7 gives -1.
			if(Math.Abs(v) < NPoint.TOL)return 0;
			if(v<0)return -1;
			return 1;
		}
		
		//0不相交,1相交a,b叉叉,2与a相交,3与b相交
		public int Intersect(NLine lx, ref Point2d pt)
		{
			Vector2d N2 = N.Rotate90();
			// These are the signed distances of lx's ends from this line.
			double dx1 = N2*(lx.SP.Point - SP.Point);
			double dx2 = N2*(lx.EP.Point - SP.Point);
			
			int c1 = getdist(dx1);
			int c2 = getdist(dx2);
			
			//都在线上;
			if((c1 == 0) && (c2 == 0))return 0;
			//在同侧;
			if(c1>0 && c2>0)return 0;
			if(c1<0 && c2<0)return 0;
			
			N2 = lx.N.Rotate90();
			double dx3 = N2*(SP.Point - lx.SP.Point);
			double dx4 = N2*(EP.Point - lx.SP.Point);
			
			int c3 = getdist(dx3);
			int c4 = getdist(dx4);
			
			if((c3 == 0) && (c4 == 0))return 0;
			if(c3>0 && c4>0)return 0;
			if(c3<0 && c4<0)return 0;
			
			// Ends that touch ends, with a point of each line on the other, count as no crossing.
			if((c1==0)||(c2==0))
			{
				if((c3==0)||(c4==0))return 0;
			}
			
			// The crossing's fraction along lx: dx1=2 and dx2=-6 give 0.25.
			double d = dx1/(dx1-dx2);
			pt = lx.SP.Point + (lx.EP.Point-lx.SP.Point)*d;
			
			bool _1 = ((c1 > 0) && (c2 < 0))||((c1 < 0) && (c2 > 0));
			bool _2 = ((c3 > 0) && (c4 < 0))||((c3 < 0) && (c4 > 0));
			
			// Returns 1 for a proper crossing. It returns 2 when lx straddles this line and one of
			// this line's ends lies on lx, and 3 for the reverse case.
			if(_1 && _2)return 1;
			if(_1)return 2;
			if(_2)return 3;
			return 0;
		}
	}
}
