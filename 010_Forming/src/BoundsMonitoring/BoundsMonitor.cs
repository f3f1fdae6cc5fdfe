/*
 * Measures where drawing would land instead of painting it. Each drawing call merges an
 * axis-aligned box for its geometry into the bounds field, so after a figure draws itself through
 * this monitor, bounds covers everything it drew. Colour, edit text and paths add nothing.
 * Polylines are split into line and arc calls that update bounds in turn. Text is measured from
 * its laid-out glyph lines without rendering.
 */
namespace BoundsMonitoring
{
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Linq;

    /// <summary>计算绘制对象的范围</summary>
    class BoundsMonitor : Forming.Monitor
    {
        /// <summary>累计的绘制范围</summary>
        internal Forming.Boundf bounds = Forming.Boundf.Infinity();

        /// <summary>设置颜色</summary>
        /// <param name="color"></param>
        public override void SetColor(Color color)
        {
        }

        /// <summary>设置编辑的字符串，如“层1线”</summary>
        public override void SetEdit(string v)
        {
        }

        /// <summary>绘制直线段</summary>
        public override void DrawLine(Forming.Pointf p1, Forming.Pointf p2)
        {
            bounds.Update(new Forming.Boundf(p1, p2));
        }

        /// <summary>绘制直线段</summary>
        public override void DrawLine(float x1, float y1, float x2, float y2)
        {
            bounds.Update(new Forming.Boundf(new Forming.Pointf(x1, y1), new Forming.Pointf(x2, y2)));
        }

        /// <summary>绘制路径</summary>
        internal override void DrawPath(GraphicsPath path)
        {
        }

        /// <summary>绘制文本</summary>
        /// <param name="text">文本串</param>
        /// <param name="pt">文本串放置的位置</param>
        /// <param name="size">文字的大小</param>
        /// <param name="angle">文本串的旋转角</param>
        /// <param name="alignment">对齐方式(1中1 2中2 4右1 8右2)</param>
        public override void DrawText(string text, Forming.Pointf pt, float size, float angle, int alignment, float xscale)
        {
            // BuildLines yields one entry per text line. A null or empty result leaves bounds
            // unchanged.
            var pts = Cad.TextRendering.TextFontLoader.Instance.BuildLines(text, size);

            if (pts == null || pts.Length == 0) return;

            /* 布局分析 */
            float dy = 0.2f * size;
            // Lines are size high, with a gap of 0.2*size between them: three lines at size 10
            // give h = 30 + 2*2 = 34.
            float h = size * pts.Length + dy * (pts.Length - 1);
            float w = pts.Max(a => a.TotalAdvance());	// 对每行求长度、取最大值

            // The alignment bits move the local box origin. Bit 4 starts y at -h/2 and bit 8 at
            // -h, with 4 winning if both are set. Bit 1 starts x at -w/2 and bit 2 at -w, with 1
            // winning. With no bits the box starts at (0,0).
            float y = (alignment & 4) > 0 ? -h / 2 : (alignment & 8) > 0 ? -h : 0;
            float x = (alignment & 1) > 0 ? -w / 2 : (alignment & 2) > 0 ? -w : 0;
            // The four local corners go through a matrix combining rotation by -angle, horizontal
            // scale xscale and translation to pt. The bound is the box around the transformed
            // corners, so rotated text gives a larger axis-aligned box.
            Forming.MatrixF mat = Forming.MatrixF.Rotation(-angle);
            mat *= Forming.MatrixF.Scale(xscale, 1);
            mat *= Forming.MatrixF.Translation(pt.X, pt.Y);
            Forming.Pointf[] p = new Forming.Pointf[4] { mat * new Forming.Pointf(x, y), mat * new Forming.Pointf(x, y + h),
                    mat * new Forming.Pointf(x + w, y + h), mat * new Forming.Pointf(x + w, y) };
            bounds.Update(new Forming.Boundf(p));
        }

        /// <summary>绘制填充圆</summary>
        /// <param name="pt">圆心</param>
        /// <param name="r">半径</param>
        public override void FillCircle(Forming.Pointf pt, float r)
        {
            // A circle is bounded by the square pt±r: centre (10,10) with r 5 gives (5,5)-(15,15).
            bounds.Update(new Forming.Boundf(new Forming.Pointf(pt.X - r, pt.Y - r), new Forming.Pointf(pt.X + r, pt.Y + r)));
        }

        /// <summary>绘制圆弧</summary>
        public override void DrawArc(Forming.Pointf sp, Forming.Pointf ep, float bulge)
        {
            Forming.Arcf arc = new Forming.Arcf(sp, ep,  bulge);
            // The arc's own bound is used rather than its endpoints, because a bulging arc can
            // reach beyond its chord.
            bounds.Update(arc.GetBound());
        }

        /// <summary>绘制圆弧</summary>
        public override void DrawArc(Forming.Arcf arc)
        {
            bounds.Update(arc.GetBound());
        }

        /// <summary>绘制典型线</summary>
        public override void DrawPolyline(IList<Forming.VertexF> pts, float w, bool closed)
        {
            int n = pts.Count;
            // An open polyline of n points has n-1 edges. A closed one adds an edge from the last
            // point back to pts[0] through the wrap below, so 4 closed points give 0-1, 1-2, 2-3,
            // 3-0. An empty open list makes n -1, and the loop does not run.
            if (!closed) n--;
            for (int k = 0; k < n; k++)
            {
                Forming.VertexF p1 = k == pts.Count - 1 ? pts[0] : pts[k + 1];
                // The bulge stored on the start vertex of each edge decides whether that edge is
                // straight or an arc.
                if (pts[k].Bulge == 0)
                    DrawLine(pts[k].Point, p1.Point);
                else
                    DrawArc(pts[k].Point, p1.Point, pts[k].Bulge);
            }
        }

        /// <summary>
        /// Same edge walk as the vertex overload, with every edge straight.
        /// </summary>
        public override void DrawPolyline(IList<Forming.Pointf> pts, float w, bool closed)
        {
            int n = pts.Count;
            if (!closed) n--;
            for (int k = 0; k < n; k++)
            {
                Forming.Pointf p1 = k == pts.Count - 1 ? pts[0] : pts[k + 1];
                DrawLine(pts[k], p1);
            }
        }

        /// <summary>绘制覆盖</summary>
        public override void Around(IList<Forming.VertexF> pts, int swg, int ewg, float r, float w)
        {
            // The outline lies at offset r, where GraphicsRenderer draws it.
            Forming.Around a = new Forming.Around(pts, swg, ewg);
            // The covering shape's bound is taken at offset r; the width w plays no part in it.
            bounds.Update(a.GetBound(r));
        }
    }
}
