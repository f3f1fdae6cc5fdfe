/*
 * Draws onto a GDI+ Graphics through a world-to-device transform whose default flips y, so world y
 * points up. Pens and brushes are cached per color; when RenderMode is above zero, a single dashed
 * pen and a single hatched brush are reused and rebuilt whenever the color changes. The copy
 * constructor shares the transform and caches, so ReleaseResources on one instance disposes pens
 * others still hold. AttachCanvas must precede drawing; DetachCanvas drops only the edit pen.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using Cad.TextRendering;
using Forming;

namespace Rendering
{
	class GraphicsRenderer : Monitor
	{
		internal int RenderMode;
		internal Graphics Canvas;
		MatrixF xForm = new MatrixF(1, 0, 0, -1, 0, 0);
		/// <summary>
		/// Pen width in world units, 1/M11, so strokes stay one device pixel wide, e.g. M11 4 gives
		/// 0.25.
		/// </summary>
		float mlen = 1;
		Hashtable mPens = new Hashtable();
		Hashtable mBrushes = new Hashtable();
		Pen mEditPen;
		HatchBrush mEditBrush;

		internal GraphicsRenderer()
		{
			Canvas = null;
		}

		internal GraphicsRenderer(GraphicsRenderer monitor)
		{
			Canvas = monitor.Canvas;
			RenderMode = monitor.RenderMode;
			xForm = monitor.xForm;
			mlen = monitor.mlen;
			mColor = monitor.mColor;
			mPens = monitor.mPens;
			mEditPen = monitor.mEditPen;
			mBrushes = monitor.mBrushes;
			mEditBrush = monitor.mEditBrush;
		}

		internal void ReleaseResources()
		{
			if (mEditPen != null)
				mEditPen.Dispose();

			foreach (Pen p in mPens.Values)
			{
				p.Dispose();
			}

			if (mEditBrush != null)
				mEditBrush.Dispose();

			foreach (Brush b in mBrushes.Values)
			{
				b.Dispose();
			}
		}

		internal void AttachCanvas(Graphics gi)
		{
			Canvas = gi;
			gi.Transform = (Matrix)xForm;
		}

		internal void DetachCanvas()
		{
			if (mEditPen != null)
			{
				mEditPen.Dispose();
				mEditPen = null;
			}
			Canvas = null;
		}

		internal void ClearCanvas(Color c)
		{
			Canvas.Clear(c);
		}

		internal MatrixF Transform
		{
			get { return xForm; }
			set
			{
				xForm = value;
				if (Canvas != null)
					Canvas.Transform = (Matrix)xForm;
				mlen = 1 / xForm.M11;
			}
		}

		internal float Scale
		{
			get { return xForm.M11; }
		}

		internal Pointf DeviceToWorld(Point p)
		{
			// Undoes translation then scale per axis, e.g. M11 2, M31 100, X 110 gives 5; the
			// negative M22 restores upward y.
			double rx = (p.X - xForm.M31) / xForm.M11;
			double ry = (p.Y - xForm.M32) / xForm.M22;
			return new Pointf((float)rx, (float)ry);
		}

		internal Point WorldToDevice(Pointf p)
		{
			// Uses M11 for both axes and negates y, so it inverts DeviceToWorld only while M22
			// equals -M11.
			int rx = (int)Math.Round(p.X * Scale + xForm.M31);
			int ry = (int)Math.Round(-p.Y * Scale + xForm.M32);
			return new Point(rx, ry);
		}

		// ################################# 
		// Rendrer Interface 
		// ################################# 

		public override void SetEdit(string strEdit)
		{
		}

		public override void SetColor(Color c)
		{
			mColor = c;
		}

		public override void DrawLine(float x0, float y0, float x1, float y1)
		{
			Pen p = GetPen();
			Canvas.DrawLine(p, x0, y0, x1, y1);
		}

		public override void DrawLine(Pointf s, Pointf e)
		{
			Pen p = GetPen();
			Canvas.DrawLine(p, (PointF)s, (PointF)e);
		}

		private Pen GetPen()
		{
			// Pick editting pen
			if (RenderMode > 0)
			{
				if (mEditPen != null)
				{
					if (mEditPen.Color == mColor)
						return mEditPen;
					else
						mEditPen.Dispose();
				}

				// Dash lengths are multiples of the pen width, here mlen.
				mEditPen = new Pen(mColor, mlen);
				mEditPen.DashPattern = new float[] { 3, 3 };
				return mEditPen;
			}

			// Through pen look up table
			Pen p = (Pen)mPens[mColor];
			if (p == null)
			{
				p = new Pen(mColor);
				mPens.Add(mColor, p);
			}
			// Reset every call because DrawPolyline and Around change the shared pen's width.
			p.Width = mlen;
			return p;
		}

		// Pick filling brush...
		private Brush GetBrush()
		{
			// Pick editting brush
			if (RenderMode > 0)
			{
				if (mEditBrush != null)
				{
					if (mEditBrush.ForegroundColor == mColor)
						return mEditBrush;
					else
						mEditBrush.Dispose();
				}

				// Rebuilt when the color differs; Trellis over black, keyed on the foreground
				// color.
				mEditBrush = new HatchBrush(HatchStyle.Trellis, mColor, Color.Black);
				return mEditBrush;
			}

			// Through brush look up table
			Brush p = (Brush)mBrushes[mColor];
			if (p == null)
			{
				p = new SolidBrush(mColor);
				mBrushes.Add(mColor, p);
			}
			return p;
		}

		internal override void DrawPath(GraphicsPath path)
		{
			Pen p = GetPen();
			Canvas.DrawPath(p, path);
		}

		public override void DrawText(string txt_, Pointf lb, float height, float angle = 0f, int align = 0, float xscale = 1f)
		{
			var lines = TextFontLoader.Instance.BuildLines(txt_, height);
			if (lines == null || lines.Length == 0)
				return;
			var slant = 0.2f * height;
			float tw = height * lines.Length + slant * (lines.Length - 1);
			float x = 0;
			// Bit 4 centers the block vertically, bit 8 puts the first baseline at -height;
			// otherwise the block sits above the origin.
			float y = (align & 4) > 0 ? tw / 2 - height : (align & 8) > 0 ? -height : tw - height;
			// Combined in the order scale x, rotation, translation to lb.
			var m0 = MatrixF.Scale(xscale, 1);
			m0 *= MatrixF.Rotation(angle);
			m0 *= MatrixF.Translation((float)lb.X, (float)lb.Y);
			for (int i = 0; i < lines.Length; i++)
			{
				// Bit 1 centers each line, bit 2 right-aligns it by its advance.
				x = (align & 1) > 0 ? -lines[i].TotalAdvance() / 2 : (align & 2) > 0 ? -lines[i].TotalAdvance() : 0;
				lines[i].DrawRuns(this, x, y, m0);
				y -= height + slant;
			}
		}

		public override void DrawPolyline(IList<Pointf> pts, float width, bool close)
		{
			if (GetMode(2) > 0)
				return;

			Pen p = GetPen();
			// Widths of 1 or less fall back to the one-pixel width.
			p.Width = width <= 1 ? (float)mlen : (float)width;
			if (close)
				Canvas.DrawPolygon(p, pts.Select(x => (PointF)x).ToArray());
			else
				Canvas.DrawLines(p, pts.Select(x => (PointF)x).ToArray());
		}

		public override void DrawPolyline(IList<VertexF> pts, float width, bool close)
		{
			if (GetMode(2) > 0)
				return;

			Pen p = GetPen();
			p.Width = width <= 1 ? (float)mlen : (float)width;
			using (GraphicsPath path = VertexF.CreatePath(pts, close))
			{
				Canvas.DrawPath(p, path);
			}
		}

		public override void DrawArc(Arcf arc)
		{
			if (arc.Radius > 0)
			{
				Pointf c = arc.Center;
				float r = (float)arc.Radius;
				float d = r + r;
				Pen p = GetPen();
				// Sweeps from EAngle by the negated total angle.
				Canvas.DrawArc(p, new RectangleF(c.X - r, c.Y - r, d, d), arc.EAngle.TODU(), (-arc.TotalAngle).TODU());
			}
		}

		public override void DrawArc(Pointf s, Pointf e, float bulge)
		{
			Arcf arc = new Arcf(s, e, bulge);
			if (arc.Radius > 0)
			{
				Pointf c = arc.Center;
				float r = (float)arc.Radius;
				float d = r + r;
				Pen p = GetPen();
				// A positive bulge sweeps forward from SAngle, otherwise backward from EAngle.
				Canvas.DrawArc(p, new RectangleF(c.X - r, c.Y - r, d, d), (bulge > 0 ? arc.SAngle : arc.EAngle).TODU(), (bulge > 0 ? arc.TotalAngle : -arc.TotalAngle).TODU());
			}
		}

		public override void FillCircle(Pointf c, float dia)
		{
			// The rectangle is 2·dia wide, so dia acts as the radius.
			Canvas.FillEllipse(GetBrush(), new RectangleF(c.X - dia, c.Y - dia, dia * 2, dia * 2));
		}

		// Highlight region
		public override void Around(IList<VertexF> pts, int left, int right, float r, float th)
		{
			Around ak = new Around(pts, left, right);
			GraphicsPath path = ak.GetPath(r);
			if (path == null)
				return;

			if (RenderMode == 2)
			{
				// Mode 2 strokes with a temporary white pen disposed right after.
				Pen pen = new Pen(Color.White, th);
				Canvas.DrawPath(pen, path);
				pen.Dispose();
			}
			else
			{
                Pen pen;
				if (RenderMode > 0)
				{
					Brush b = GetBrush();
					// Thick pen over the hatched brush; mode 1 disposes it below.
					pen = new Pen(b, th);
				}
				else
				{
					// Mode 0 reuses the cached pen; the next GetPen restores its width.
					pen = GetPen();
					pen.Width = th;
				}
				Canvas.DrawPath(pen, path);
				if (RenderMode == 1)
					pen.Dispose();
			}
			path.Dispose();
		}
	}
}
