using System;

namespace Forming {
	
	/// <summary>
	/// 多义线实体
	/// </summary>
	public class fPolyline : Figure {
		
		/// <summary>
		/// 缓存顶点
		/// <summary>
		VertexF[] vs;
		
		/// <summary>
		/// 是否闭合
		/// <summary>
		bool close = false;
		
		/// <summary>
		/// 创建多义线
		/// <summary>
		public fPolyline() {}
		
		/// <summary>
		/// 根据顶点创建多义线
		/// <summary>
		public fPolyline(System.Collections.Generic.IList<VertexF> vs) {
			
			// 根据顶点初始化多义线
			this.vs = System.Linq.Enumerable.ToArray(vs);
		}
		
		/// <summary>
		/// 是否闭合
		/// <summary>
		public bool Close {
			get { return (close); }
			set { close = value; }
		}
		
		/// <summary>
		/// 获取顶点
		/// <summary>
		public VertexF this[int i] {
			get {
			
				// 越界
				if (i<0) {
					// The index wraps by one length only. With 4 vertices, -1 gives vertex 3 and 4
					// gives vertex 0, but -5 or 8 still fall outside the array.
					i += vs.Length;
				} else
				if (i>=vs.Length) {
					i -= vs.Length;
				}
				
				// 获取顶点
				return vs[i];
			}
		}
		
		#region 辅助类
		
		/// <summary>
		/// 偏移计算的顶点
		/// <summary>
		class OffsetVertex {
			
			/// <summary>
			/// 前后顶点
			/// <summary>
			private OffsetVertex prev;
			private OffsetVertex next;
			
			/// <summary>
			/// 顶点属性
			/// <summary>
			private VertexF _vf;
			private Vectorf s;
			private Arcf arc;
			public VertexF startPoint;
			public VertexF endPoint;
			private bool called;
			
			/// <summary>
			/// 来自简单图形的端点
			/// <summary>
			public OffsetVertex(VertexF vf) {
				_vf = vf;
			}
			
			/// <summary>
			/// 构建节点结构
			/// <summary>
			public void LinkTo(OffsetVertex c) {
				
				// 尾端相连
				next = c;
				// Links both ways so that Offset can read the previous segment's direction or arc
				// at a corner.
				c.prev = this;
				
				// 弧的两边
				if (_vf.Bulge!=0) {
					// A non-zero bulge makes the segment to the next vertex an arc. Otherwise only
					// the unit direction of the straight segment is kept.
					arc = new Arcf(_vf.Point,c._vf.Point,_vf.Bulge);
				} else {
					s = (c._vf.Point-_vf.Point).Normal();
				}
			}
			
			/// <summary>
			/// 顶点扩张
			/// <summary>
			public void Offset(float a) {
				
				// 前一个未经过
				if (called) {
					return;
				}
				// The flag is set before recursing, so each vertex in the chain is offset at most
				// once.
				called = true;
				
				// 直线 - 圆弧 - 直线
				if (prev!=null && next!=null) {
					if (_vf.Bulge==0f && prev._vf.Bulge==0f) {
						PP1(a);
					} else
					if (_vf.Bulge==0f) {
						PA0(a);
					} else
					if (prev._vf.Bulge==0f) {
						AP0(a);
					}
				} else
				
				// 开始点
				if (next!=null) {
					if (_vf.Bulge==0f) {
						startPoint = endPoint = _vf + s.R90*a;
					} else {
						Arcf arc = this.arc;
						// The bulge sign decides the offset side: a negative bulge grows the
						// radius by a, and a positive bulge shrinks it.
						if (_vf.Bulge<0) {
							arc.Radius += a;
							startPoint = endPoint = new VertexF(arc.EndPoint,0);
						} else {
							arc.Radius -= a;
							startPoint = endPoint = new VertexF(arc.StartPoint,0);
						}
					}
				} else
				
				// 结束点
				if (prev!=null) {
					if (prev._vf.Bulge==0f) {
						startPoint = endPoint = _vf + prev.s.R90*a;
					} else {
						Arcf arc = prev.arc;
						if (prev._vf.Bulge<0) {
							arc.Radius += a;
							startPoint = endPoint = new VertexF(arc.StartPoint,0);
						} else {
							arc.Radius -= a;
							startPoint = endPoint = new VertexF(arc.EndPoint,0);
						}
					}
				}
				
				// 下一个点
				if (next!=null) {
					// Recursion walks forward one vertex per call until the last vertex.
					next.Offset(a);
				}
			}
			
			/// <summary>
			/// 直线 - 直线
			/// <summary>
			private void PP1(float a) {
				
				// 处于直道
				if (Math.Abs(prev.s*this.s)>0.9998) {
					startPoint = _vf + prev.s.R90*a;
					endPoint = _vf + this.s.R90*a;
					return;
				}
				
				// 向外扩张
				Vectorf s = this.s;
				Vectorf sn = prev.s;
				Vectorf s1 = s - sn;
				// Scaling the direction difference so its part along the perpendicular equals a
				// gives the point where both offset lines meet.
				float n = new Vectorf(s.Y,-s.X) * s1;
				n = a/n;
				s1 *= n;
				startPoint = endPoint = _vf + s1;
			}
			
			/// <summary>
			/// 直线 - 圆弧
			/// <summary>
			private void PA0(float a) {
			}
			
			/// <summary>
			/// 圆弧 - 直线
			/// <summary>
			private void AP0(float a) {
			}
		}
		#endregion
	}
}
