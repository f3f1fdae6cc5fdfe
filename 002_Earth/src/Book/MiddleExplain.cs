/*
 * TypePoint turns a type name and optional lengths into a string array. MiddleExplain accumulates
 * weighted 2D points, SLength values and paired Jtous/Jlens entries through its Add methods.
 * ZPoint rewrites the stored points in place: it shifts them by the bounding-box corner, picks the
 * direction from consecutive edges that gives the widest projected spread, rotates by the negative
 * of that direction's angle, shifts again and finally negates every Y.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Earth.Arith;
using Earth.Steel;
using Grand;
namespace Earth.Book
{
	class TypePoint
	{
		string m_type;
		int[] m_lens;

		public TypePoint(string t, params int[] ls) {
			m_type = t;
			// A null or empty ls leaves m_lens null, so Data returns only the type.
			if (ls != null && ls.Length > 0) {
				m_lens = ls;
			}
		}

		public string[] Data {
			get {
				if (m_lens == null || m_lens.Length == 0) {
					return new string[] { m_type };
				} else {
					// For example, type "A" with lengths 10 and 20 gives {"A", "10", "20"}.
					string[] ss = new string[m_lens.Length + 1];
					ss[0] = m_type;
					for (int ci = 0; ci < m_lens.Length; ++ci) {
						ss[ci + 1] = m_lens[ci].ToString();
					}
					return ss;
				}
			}
		}
	}

	class MiddleExplain
	{
		#region	变量
		struct Point
		{
			public Point2d Position;
			public double Weight;
			public Point(double x, double y, double b) {
				Position = new Point2d(x, y);
				Weight = b;
			}
			public Point(Point2d pt, double b) {
				Position = pt;
				Weight = b;
			}
			public static Point operator -(Point p, Vector2d v) {
				return new Point(p.Position - v, p.Weight);
			}
			public Point Mirror() {
				return new Point(Position.X, -Position.Y, Weight);
			}
		}

		List<Point>			Points;
		List<SLength>		Lengths;

		List<string>		Jtous;
		List<int>			Jlens;
		#endregion

		#region	函数
		public MiddleExplain() {
			Points = new List<Point>(8);
			Lengths = new List<SLength>(8);
			Jtous = new List<string>(8);
			Jlens = new List<int>(8);
		}

		public void AddLength(SLength len) {
			Lengths.Add(len);
		}

		/// <summary>
		/// Jtous and Jlens stay index-aligned because each call appends to both.
		/// </summary>
		public void AddJentou(string typ,int len) {
			Jtous.Add(typ);
			Jlens.Add(len);
		}

		public void AddPoint(double x,double y,double t) {
			Points.Add(new Point(x, y, t));
		}

		/// <summary>
		/// 将所有的点,移动到一个合适的位置
		/// </summary>
		void ZPoint() {
			// 只有一个点的时候,没有办法计算
			if (Points.Count<2) {
				return;
			}
			// 计算最小包容
			Bound2d bo = new Bound2d(Points[0].Position);
			for(int ci=1;ci<Points.Count;++ci){
				bo.Add(Points[ci].Position);
			}

			// Shifts every point by the box corner (X1, Y1).
			Vector2d vp = new Vector2d(bo.X1, bo.Y1);
			for (int ci = 0; ci < Points.Count; ++ci) {
				Points[ci] = Points[ci] - vp;
			}
			
			// 计算最大宽度方向
			double mn=0,wd=0;
			double mx=0,l=0;
			Vector2d v2d=new Vector2d(0,0);
			for(int ci=0;ci<Points.Count-1;++ci){
				Vector2d dv=(Points[ci+1].Position-Points[ci].Position);
				vp=dv.Normal();

				// 计算最长宽度
				mx=0; mn=0;
				for(int cj=1;cj<Points.Count;++cj){
					l=vp*(Points[cj].Position-Points[0].Position);
					mn=System.Math.Min(mn,l);
					mx=System.Math.Max(mx,l);
				}

				// 计算最宽宽度值
				double l2=mx-mn;
				// The first edge always seeds wd and v2d; later edges replace them only with a
				// strictly larger spread, so ties keep the earlier edge.
				if(ci==0 || wd<l2){
					wd=l2;
					v2d=vp;
				}
			}
			v2d=v2d*v2d.Reading();
			
			// 计算该方向与X轴正向夹角
			double a2 = v2d.Angle();
			// A zero angle skips both the rotation and the second shift.
			if (a2 != 0) {
				Matrax3d m3d = Matrax3d.CreateRotateZ(-a2);

				for (int ci = 0; ci < Points.Count; ++ci) {
					Point2d p2d = Points[ci].Position.Transform(m3d);
					// The box is rebuilt from the rotated points so the second shift uses their
					// new corner.
					if (ci == 0) {
						bo = new Bound2d(p2d);
					} else {
						bo.Add(p2d);
					}
					Points[ci] = new Point(p2d, Points[ci].Weight);
				}
				vp = new Vector2d(bo.X1, bo.Y1);
				for (int ci = 0; ci < Points.Count; ++ci) {
					Points[ci] = Points[ci] - vp;
				}
			}
			
			// 最后将Y轴翻转一次
			for (int ci = 0; ci < Points.Count; ++ci) {
				Points[ci] = Points[ci].Mirror();
			}
		}
		#endregion
	}
}
