/*
 * Point types for geometry work. Mo_Point holds coordinates and can raise a change event.
 * Mo_PointList merges points that lie within one unit of each other, so nearby coordinates share a
 * single Mo_Point instance. Mo_Baozhu groups a start point, an end point, a Pan value and a list
 * of further points.
 */
using System;
using System.Collections.Generic;
using Grand;

namespace BasePlate
{
	class Mo_MovePointEventArgs : EventArgs
	{
		private string message;

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Mo_MovePointEventArgs(string message)
		{
			this.message = message;
		}
		public string Message
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
			get { return message; }
		}
	}

	delegate void TextBoxChangedHandle(object sender, Mo_MovePointEventArgs e);

	class Mo_Point
	{
		public double X;
		public double Y;

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Mo_Point()
		{
			this.X = this.Y = 0;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Mo_Point(double x, double y)
		{
			this.X = x;
			this.Y = y;
		}
		public event TextBoxChangedHandle UserControlValueChanged;

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public void MovePointEvent()
		{
			// The event is raised with an empty message, and nothing happens when there are no
			// subscribers.
			if (UserControlValueChanged != null)
				UserControlValueChanged(this, new Mo_MovePointEventArgs(""));
		}

		/// <summary>
		/// The tolerance is one unit per axis, inclusive: (10,10) matches (10.8,11) but not
		/// (11.5,10).
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public bool Identical(Point2d pt)
		{
			if (Math.Abs(X - pt.X) > 1)
				return false;
			if (Math.Abs(Y - pt.Y) > 1)
				return false;
			return true;
		}
	}

	class Mo_PointList
	{
		private List<Mo_Point> Points;

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Mo_PointList()
		{
			this.Points = new List<Mo_Point>();
		}

		/// <summary>
		/// Returns the first stored point within tolerance instead of adding a new one, so callers
		/// get shared instances; the scan is linear in the list size.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Mo_Point Add(Point2d pt)
		{
			foreach (var item in Points)
			{
				if (item.Identical(pt))
					return item;
			}
			var p = new Mo_Point(pt.X, pt.Y);
			Points.Add(p);
			return p;
		}
	}

	class Mo_Baozhu
	{
		public Mo_Point SP;
		public Mo_Point EP;
		public double Pan;
		public List<Mo_Point> Points;

		/// <summary>
		/// SP and EP stay null with this constructor.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Mo_Baozhu()
		{
			this.Points = new List<Mo_Point>();
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public Mo_Baozhu(Mo_Point sp, Mo_Point ep)
		{
			this.Points = new List<Mo_Point>();
			this.SP = sp;
			this.EP = ep;
		}
	}
}
