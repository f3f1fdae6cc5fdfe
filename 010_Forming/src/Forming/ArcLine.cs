/*
 * Models a circular arc as a center, a radius and start and end angles that the first constructor
 * and the angle setters normalize into [0, 2π). Endpoints and bounds are derived from those fields
 * each time they are read. Contains checks only whether a point's polar angle about the center
 * lies inside the angular span; it does not check the distance. Intersect first rejects figures
 * whose bounds miss this arc's bounds. It then finds the circle–segment or circle–circle points
 * and keeps those that Contains accepts.
 */
using System;

namespace Forming {
	
	/// <summary>
	/// 圆弧对象
	/// </summary>
	public class ArcLine : Linear {
		/// <summary>
		/// 圆心、半径、起始角与终止角。
		/// </summary>
		public Pointf Center;
		public float Radius;
		public float startAngle;
		public float endAngle;

		/// <summary>
		/// 根据圆心与半径构造圆弧对象。起末角制的范围在[0,2PI)。
		/// </summary>
		public ArcLine(Pointf cpt, float r, float sa, float ea) {
			Center = cpt;
			Radius = r;
			// Normalizing lets Contains compare raw angle values; for example, -π/2 is stored as
			// 3π/2.
			startAngle = (float)MathUtil.NormalizeAngleTwoPi(sa);
			endAngle = (float)MathUtil.NormalizeAngleTwoPi(ea);
		}

		/// <summary>
		/// 根据端点和弧突度构造圆弧对象。
		/// </summary>
		public ArcLine(Pointf sp, Pointf ep, float bulge) {
			// Geometry from endpoints and bulge comes from Arcf, and its angles are stored without
			// normalizing them again.
			Arcf arc = new Arcf(sp, ep, bulge);
			Center = arc.Center;
			Radius = arc.Radius;
			startAngle = arc.SAngle;
			endAngle = arc.EAngle;
		}

		/// <summary>
		/// 起始角度，局部属性。
		/// </summary>
		public float StartAngle {
			get { return startAngle; }
			set { startAngle = (float)MathUtil.NormalizeAngleTwoPi(value); }
		}

		/// <summary>
		/// 终止角度，局部属性。
		/// </summary>
		public float EndAngle {
			get { return endAngle; }
			set { endAngle = (float)MathUtil.NormalizeAngleTwoPi(value); }
		}

		/// <summary>
		/// 起端点，计算属性。
		/// </summary>
		public Pointf Start {
			get { return GetPointAtAngle(startAngle); }
			// Only the angle changes, so a point off the circle is projected radially onto it.
			set { startAngle = (value - Center).Angle(); }
		}

		/// <summary>
		/// 终端点，计算属性。
		/// </summary>
		public Pointf End {
			get { return GetPointAtAngle(endAngle); }
			set { endAngle = (value - Center).Angle(); }
		}

		/// <summary>
		/// 返回图形边界，计算属性。
		/// </summary>
		public Boundf Bound {
			get { return new Arcf(Center,Radius,startAngle,endAngle).GetBound(); }
		}

		/// <summary>
		/// 计算指定角度处的点。
		/// </summary>
		public Pointf GetPointAtAngle(float angle) {
			double x = Center.X + Radius * Math.Cos(angle);
			double y = Center.Y + Radius * Math.Sin(angle);
			return new Pointf((float)x, (float)y);
		}

		/// <summary>
		/// 判断指定点是否在圆弧上。
		/// </summary>
		public bool Contains(Pointf pt) {
			
			// 忽略不计的角度误差
			float ea = 1E-10f;

			// 计算几何角度
			float ang = (pt - Center).Angle();
			float sa = startAngle;
			float ea1 = endAngle;
			
			// 分为两种情形
			if (sa <= ea1) {
				return (ang >= sa - ea && ang <= ea1 + ea);
			} else {
				return ((ang >= 0 && ang <= ea1 + ea) || (ang >= sa - ea && ang <= 2 * Math.PI));
			}
		}

		/// <summary>
		/// 计算与线段的交点。
		/// </summary>
		public Pointf[] Intersect(Linear se) {
			
			// 先进行图形范围的求交测试
			if (Bound.Intersect(se.Bound) == 0) return null;

			// 针对两种类型分别计算
			if (se is SLine) {

				// 线段的法线
				SLine sl = (SLine)se;
				// n is used as the segment's direction: d0 projects the center onto the line, so
				// n0 is the foot of the perpendicular from the center.
				Vectorf n = (sl.End - sl.Start).Normal();

				// 线段上某点到圆心的距离
				float d0 = n * (Center - sl.Start);
				Pointf n0 = sl.Start + n * d0;

				// 计算与线段的两个交点
				float a0 = (n0 - Center).Length();
				// a0 is the center's distance from the line; equal to the radius means a tangent,
				// and greater means no contact.
				if (a0 > Radius) return null;

				// 计算特定线段中角的方位
				float d1 = n * (sl.End - sl.Start);
				float d2 = n * (n0 - sl.Start);
				// A tangent point counts only if its position along the segment lies in [0, d1]
				// and Contains accepts it.
				if (a0 == Radius) {
					if (d2 < 0 || d2 > d1 || !Contains(n0)) return null;
					return new Pointf[] { n0 };
				}

				// 线段与圆周的交点
				d0 = (float)Math.Sqrt((double)Radius * (double)Radius - (double)a0 * (double)a0);
				float d01 = d2 - d0;
				float d02 = d2 + d0;
				bool b1 = (d01 >= 0 && d01 <= d1) && Contains(sl.Start + n * d01);
				bool b2 = (d02 >= 0 && d02 <= d1) && Contains(sl.Start + n * d02);
				if (b1 && b2) {
					return new Pointf[] { sl.Start + n * d01, sl.Start + n * d02 };
				} else if (b1) {
					return new Pointf[] { sl.Start + n * d01 };
				} else if (b2) {
					return new Pointf[] { sl.Start + n * d02 };
				} else {
					return null;
				}

			// 必然是圆弧
			} else if (se is ArcLine) {
				ArcLine sa = (ArcLine)se;
				Vectorf cv = sa.Center - Center;
				
				// 判断两个圆弧是否共轴
				double n = cv.Length();
				// Concentric circles yield no points, even when they coincide.
				if (n <= 1E-10) {
					return null;
				}

				// 判断两个相交是否相交
				if (n > sa.Radius + Radius) return null;
				if (n < Math.Abs(sa.Radius - Radius)) return null;

				// 单交点情形
				if (Math.Abs(n - sa.Radius - Radius) < 1E-10 || Math.Abs(n - Math.Abs(sa.Radius - Radius)) < 1E-10) {
					// In internal tangency where the other circle is larger, the contact point
					// lies away from its center.
					Pointf pt = (sa.Radius > Radius && Math.Abs(n - (sa.Radius - Radius)) < 1E-10)
						? Center - cv / (float)n * Radius : Center + cv / (float)n * Radius;
					if (Contains(pt) && sa.Contains(pt)) {
						return new Pointf[] { pt };
					} else {
						return null;
					}
				}

				// 相交的二交点情形
				double d0 = Radius * Radius;
				// d1 is the fraction of cv from this center to the common chord, ((r²-R²)/n²+1)/2;
				// equal radii give 0.5, the midpoint.
				double d1 = ((d0 - sa.Radius * sa.Radius) / (n * n) + 1) / 2;
				Vectorf d2 = cv * (float)d1;
				double d3 = d2.Length();
				double d4 = Math.Sqrt(d0 - d3 * d3);
				// d5 is the half-chord offset, turned perpendicular to the line between the
				// centers.
				Vectorf d5 = (cv / (float)n).R90 * (float)d4;
				Pointf pt1 = Center + (d2 - d5), pt2 = Center + (d5 + d2);
				bool b1 = Contains(pt1) && sa.Contains(pt1);
				bool b2 = Contains(pt2) && sa.Contains(pt2);
				if (b1 && b2) {
					return new Pointf[] { pt1, pt2 };
				} else if (b1) {
					return new Pointf[] { pt1 };
				} else if (b2) {
					return new Pointf[] { pt2 };
				} else {
					return null;
				}
			}
			return null;
		}
	}
}
