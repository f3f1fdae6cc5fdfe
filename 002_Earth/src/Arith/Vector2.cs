using System;
namespace Earth.Arith
{
	/// <summary>
	///		2维向量
	/// </summary>
	public struct Vector2<T>
	{

		public T X, Y;
		public Vector2(T x, T y)
		{
			this.X = x;
			this.Y = y;
		}

		/// <summary>
		/// Every operator computes in double and converts back here, so for an integer T each
		/// result is rounded to the nearest value, ties to even: (1,2)/2 gives (0,1). A T that
		/// Convert cannot target throws.
		/// </summary>
		internal static Vector2<T> Initial(double x, double y)
		{
			var dx = (T)Convert.ChangeType(x, typeof(T));
			var dy = (T)Convert.ChangeType(y, typeof(T));
			return new Vector2<T>(dx, dy);
		}

		/// <summary>
		///   通过角度构建一个新的向量
		/// </summary>
		/// <param name="angle">角度，弧度表示 </param>
		/// <returns></returns>
		public static Vector2<T> FromAngle(T angle)
		{
			var A = (double)Convert.ChangeType(angle, typeof(double));
			// For an integer T both components round to -1, 0 or 1.
			return Initial(Math.Cos(A), Math.Sin(A));
		}

		internal double DoubleX => (double)Convert.ChangeType(X, typeof(double));

		internal double DoubleY => (double)Convert.ChangeType(Y, typeof(double));

		/// <summary>
		///    按一定比例放大线段
		/// </summary>
		/// <param name="v"></param>
		/// <param name="s"></param>
		/// <returns></returns>
		public static Vector2<T> operator *(Vector2<T> v, T s)
		{
			var factor = (double)Convert.ChangeType(s, typeof(double));

			double x = v.DoubleX * factor;
			double y = v.DoubleY * factor;
			return Initial(x, y);
		}

		public static Vector2<T> operator /(Vector2<T> v, T s)
		{
			var factor = (double)Convert.ChangeType(s, typeof(double));

			double x = v.DoubleX / factor;
			double y = v.DoubleY / factor;
			return Initial(x, y);
		}

		//线段运算
		//向量相加
		public static Vector2<T> operator +(Vector2<T> p, Vector2<T> v)
		{
			return Initial(p.DoubleX + v.DoubleX, p.DoubleY + v.DoubleY);
		}

		//向量相减
		public static Vector2<T> operator -(Vector2<T> p, Vector2<T> v)
		{
			return Initial(p.DoubleX - v.DoubleX, p.DoubleY - v.DoubleY);
		}

		//向量取反
		public static Vector2<T> operator -(Vector2<T> v)
		{
			return Initial(-v.DoubleX, -v.DoubleY);
		}

		/// <summary>
		///    向量点乘积	U·V 
		/// </summary>
		public static T operator *(Vector2<T> u, Vector2<T> v)
		{
			double dot = u.DoubleX * v.DoubleX + u.DoubleY * v.DoubleY;
			return (T)Convert.ChangeType(dot, typeof(T));
		}

		/// <summary>
		///    向量叉乘积
		/// </summary>
		/// <remarks>
		///		/负数		从U逆时针到V介于0~180度之间
		///		/等于零		U与V平行
		///		/正数		从U顺时针到V介于0~180度之间
		/// </remarks>
		/// <param name="u"></param>
		/// <param name="v"></param>
		/// <returns></returns>
		public static T operator %(Vector2<T> u, Vector2<T> v)
		{
			// Example: (1,0) % (0,1) = 1*1 - 0*0 = 1; swapping the operands flips the sign.
			double cross = u.DoubleX * v.DoubleY - u.DoubleY * v.DoubleX;
			return (T)Convert.ChangeType(cross, typeof(T));
		}

		/// <summary>
		/// 	线段长度的平方
		/// </summary>
		public T LengthSqt()
		{
			var dx = DoubleX;
			var dy = DoubleY;
			var Length = dx * dx + dy * dy;
			return (T)Convert.ChangeType(Length, typeof(T));
		}

		/// <summary>
		/// 	单位向量
		/// </summary>
		public Vector2<T> Normal()
		{
			var dx = DoubleX;
			var dy = DoubleY;
			var s = dx * dx + dy * dy;
			if (s == 1)
				return this;
			// A zero vector gives 1/0 = infinity here, and 0 * infinity makes both components NaN.
			s = (float)(1.0 / Math.Sqrt(s));
			return Initial(dx * s, dy * s);
		}

		/// <summary>
		/// 线段(dx,dy)顺时针旋转90度后的的线段
		/// </summary>
		public Vector2<T> Perpendicular => Initial(-DoubleY, DoubleX);

		/// <summary>
		///   返回线段的长度
		/// </summary>
		public T Length()
		{
			var dx = DoubleX;
			var dy = DoubleY;
			var Length = Math.Sqrt(dx * dx + dy * dy);
			return (T)Convert.ChangeType(Length, typeof(T));
		}

		/// <summary>
		///    获取向量的夹角，返回 [-PI()~PI()] 弧度
		/// </summary>
		/// <returns></returns>
		public T Angle()
		{
			// Atan2(0,0) is 0, so the zero vector reports angle 0.
			var angle = Math.Atan2(DoubleY, DoubleX);
			return (T)Convert.ChangeType(angle, typeof(T));
		}

		/// <summary>
		///   求 两线段a，b的夹角 
		/// </summary>
		/// <param name="a">方向向量a</param>
		/// <param name="b">方向向量b</param>
		/// <returns>
		///  返回的角度区间[-PI() ~ PI()] <para></para>
		///  - 0 表示 a 与 b同向 <para></para>
		///  - -PI/2 表示  a 垂直 向上于 b  <para></para>
		///  - PI/2 表示 a 垂直 向下 于 b <para></para>
		/// </returns>
		public static T GetAngle(Vector2<T> a, Vector2<T> b)
		{
			// b needs no normalising, because Atan2 only uses the ratio of the two projections.
			// Example a=(1,0), b=(0,1): projections (0,1), result PI/2. A zero a yields NaN.
			var na = a.Normal();
			var nb = na.Perpendicular;

			//求出a与b的垂直和水平的夹角
			var _a = na * b;
			var _b = nb * b;
			var v = new Vector2<T>(_a, _b);
			//求出这个向量与x轴的夹角
			return v.Angle();
		}

		/// <summary>
		/// 	向量旋转 angle 
		/// </summary>
		/// <param name="angle">弧度表示</param>
		public Vector2<T> Rotate(T angle)
		{
			var A = (double)Convert.ChangeType(angle, typeof(double));
			var beta = Math.Cos(A);
			var sa = Math.Sin(A);
			// Rotation matrix: (1,0) rotated by PI/2 gives about (0,1).
			return Initial(DoubleX * beta - DoubleY * sa, DoubleX * sa + DoubleY * beta);
		}

		public override int GetHashCode()
		{
			// XOR gives (x,y) and (y,x) the same hash, and (a,a) always hashes to 0.
			return this.X.GetHashCode() ^ this.Y.GetHashCode();
		}

		public override string ToString()
		{
			return $"({X},{Y})";
		}
	}
}
