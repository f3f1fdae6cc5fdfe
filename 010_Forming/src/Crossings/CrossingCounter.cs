/*
 * Acts as a drawing sink that measures instead of drawing: each primitive passed to the overridden
 * Monitor methods is classified against a fixed bound, and the class index 0, 1 or 2 returned by
 * the intersect calls is tallied in counts. TakeResult turns the tallies into a hit flag according
 * to searchMode and resets them, so a caller draws one item and then takes its result. In mode 2
 * only text is tested. SetEdit must supply non-empty text before DrawText, and the first string
 * that hits is captured in originalText with the colour from SetColor. The line, arc, polyline,
 * circle, around and text calls each consult ShouldSkip first.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Cad.TextRendering.Lines;

namespace Crossings
{
    /// <summary>
    /// 用于切割段影响搜索的辅助类
    /// </summary>
    internal class CrossingCounter : Forming.Monitor
    {
        /// <summary>
        /// Tally per class index returned by the bound, arc, around and glyph-line tests; results
        /// accumulate across draws until TakeResult clears them.
        /// </summary>
        private uint[] counts = new uint[] { 0, 0, 0 };

        private int searchMode = 0; //0：表示在切割段中搜索的，1表示在已切割段进行搜索， 2表示加工工艺中的字符串替换

        private Forming.Boundf bound;

        /// <summary>
        /// Gate for mode 2: DrawText tests strings only while this is non-empty, and clears it
        /// again when a string misses.
        /// </summary>
        internal string editText = "";//当搜索一个字符串时，这个字符存储查到的原始的内容

        /// <summary>
        /// Stays null until a mode 2 string hits; once set, SetEdit and DrawText ignore further
        /// strings.
        /// </summary>
        internal Forming.fText originalText;//用于字符串，保存原始的字符串

        /// <summary>
        /// When true, the GetMode(4) condition in ShouldSkip no longer suppresses counting, but
        /// GetMode(3) still does.
        /// </summary>
        internal bool isOuter = false;




        /// <param name="bound">搜索范围</param>
        /// <param name="searchMode">搜索集合，0 表示被切割段 1 表示已切割段  2 表示工艺参数检查</param>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public CrossingCounter(Forming.Boundf bound, int searchMode, bool isOuter)
        {
            this.bound = bound;
            this.searchMode = searchMode;
            this.isOuter = isOuter;
        }

        //是否需要退出搜索
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool ShouldSkip()
        {
            // A positive GetMode(3) suppresses counting regardless of isOuter.
            if (GetMode(3) > 0)
            {
                return true;
            }
            return GetMode(4) > 0 && !isOuter;
        }


        /// <summary>
        /// 判断搜索是否命中，并清空计数
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool TakeResult()
        {
            // Nothing was counted since the last reset, so there is no hit and nothing to clear.
            if (0 == counts[0] && 0 == counts[1] && 0 == counts[2])
            {
                return false;
            }
            bool result = false;
            if (0 == searchMode)
            {
                // Mode 0 requires every counted item to fall in class 1: counts {0,2,0} is a hit,
                // while {1,2,0} or {0,2,1} is not.
                result = 0 == counts[0] && 0 < counts[1] && 0 == counts[2];
            }
            else
            {
                // Other modes accept any item in class 1 or 2, even if class 0 items were also
                // counted: {3,0,1} is a hit.
                result = 0 < counts[1] || 0 != counts[2];
            }

            // Reset so the next query starts from zero.
            counts[0] = 0;
            counts[1] = 0;
            counts[2] = 0;
            return result;
        }


        /// <summary>
        /// 只适用于字符串，记录查到的原始内容
        /// </summary> 
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void SetEdit(string edit)
        {
            // Only a non-empty edit string given in mode 2 before any string has been captured is
            // kept; other calls leave editText unchanged.
            if (2 == searchMode && null == originalText && null != edit && edit.Length > 0)
            {
                editText = edit;
            }
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void SetColor(System.Drawing.Color color)
        {
            // Stored so that a captured mode 2 string keeps the colour that was set before it was
            // drawn.
            mColor = color;
        }


        /// <summary>
        /// 绘制线段
        /// </summary> 
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void DrawLine(float x1, float y1, float x2, float y2)
        {
            if (ShouldSkip())
            {
                return;
            }
            // Geometry is not counted in mode 2, which only tests text.
            if (searchMode > 1)
            {
                return;
            }
            // The class returned for the segment selects which tally is incremented.
            counts[bound.Intersect(new Forming.Segment(x1, y1, x2, y2))]++;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void DrawLine(Forming.Pointf start, Forming.Pointf end)
        {
            if (ShouldSkip())
            {
                return;
            }
            if (searchMode > 1)
            {
                return;
            }
            counts[bound.Intersect(new Forming.Segment(start, end))]++;
        }


        /// <summary>
        /// 绘制字符串
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void DrawText(string text, Forming.Pointf position, float height, float angle = 0, int alignment = 0, float xScale = 1f)
        {
            if (ShouldSkip())
            {
                return;
            }
            if (2 == searchMode)
            {
                // Mode 2 tests a string only after SetEdit has supplied text and before any string
                // has been captured.
                if (null != originalText || "" == editText)
                {
                    return;
                }
            }
            // Each GlyphLine is one laid-out line of the text; null or empty output counts
            // nothing.
            GlyphLine[] lines = Cad.TextRendering.TextFontLoader.Instance.BuildLines(text, height);
            if (null != lines && 0 != lines.Length)
            {
                // Lines are spaced by a gap of 0.2 × height, so for height 10 and three lines
                // totalHeight = 3·10 + 2·2 = 34.
                float gap = 0.2f * height;
                float totalHeight = height * lines.Length + gap * (lines.Length - 1);
                //根据对齐方式计算字符串的位置
                float maxWidth = lines.Max(u => u.TotalAdvance());
                // Bit 4 centres the box vertically (top -17 in the example), bit 8 makes it end at
                // the anchor (top -34), and otherwise it starts at 0. Bits 1 and 2 do the same
                // horizontally with maxWidth. Bit 4 takes precedence over 8, and bit 1 over 2.
                float top = 0 < (alignment & 4) ? -totalHeight / 2 : (0 < (alignment & 8) ? -totalHeight : 0);
                float left = 0 < (alignment & 1) ? -maxWidth / 2 : (0 < (alignment & 2) ? -maxWidth : 0);
                // For a local point, x is scaled by xScale, the point is turned by angle, and then
                // the anchor position is added, because the translation factor comes last.
                Forming.MatrixF matrix = Forming.MatrixF.Rotation(-angle);
                matrix *= Forming.MatrixF.Scale(xScale, 1);
                matrix *= Forming.MatrixF.Translation(position.X, position.Y);
                // The whole string is tested first as this transformed box.
                Forming.Pointf[] corners = new Forming.Pointf[]{
				matrix * new Forming.Pointf(left, top),
				matrix * new Forming.Pointf(left, top + totalHeight),
				matrix * new Forming.Pointf(left + maxWidth, top + totalHeight),
				matrix * new Forming.Pointf(left + maxWidth, top)
			};
                int hit = bound.Intersect(new Forming.Boundf(corners));
                // Class 0 or 1 for the box settles the string as one item; any other result falls
                // back to per-line tests, and each line adds its own tally.
                if (0 == hit || 1 == hit)
                {
                    counts[hit]++;
                }
                else
                {
                    //查找到边之后，各个字符单独查找，以加强搜索效率
                    left = 0;
                    // top now holds the lowest y of the first line's band. With no vertical bit
                    // and the example numbers it is 34 - 10 = 24, then 12 and 0 as it steps down
                    // by height + gap, which matches the box 0..34. Bit 4 starts at 7 and bit 8 at
                    // -10.
                    top = 0 < (alignment & 4) ? totalHeight / 2 - height : (0 < (alignment & 8) ? -height : totalHeight - height);
                    matrix = Forming.MatrixF.Rotation(-angle);
                    matrix *= Forming.MatrixF.Scale(xScale, 1);
                    matrix *= Forming.MatrixF.Translation(position.X, position.Y);
                    for (int s = 0; s < lines.Length; s++)
                    {
                        // Each line is aligned by its own advance, not by maxWidth.
                        left = 0 < (alignment & 1) ? -lines[s].TotalAdvance() / 2 : (0 < (alignment & 2) ? -lines[s].TotalAdvance() : 0);
                        counts[lines[s].HitTest(bound, left, top, matrix)]++;
                        top -= height + gap;
                    }
                }
            }

            //对于内容显示的字符串来说，查到相交后，保存原始的字符串
            if (2 == searchMode)
            {
                // A hit in class 1 or 2 captures the string with its style; a miss clears
                // editText, so the next string needs a new SetEdit.
                if (0 < counts[1] || 0 < counts[2])
                {
                    originalText = new Forming.fText(position, text, height);
                    originalText.Color = mColor;
                    originalText.Angle = angle;
                    originalText.Alignment = alignment;
                    originalText.Xscale = xScale;
                    return;
                }
                editText = "";
            }
        }



        /// <summary>
        /// 绘制两个端点直线或者圆弧
        /// </summary> 
        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void DrawPolyline(IList<Forming.VertexF> pts, float width, bool closed)
        {
            if (ShouldSkip())
            {
                return;
            }
            if (searchMode > 1)
            {
                return;
            }
            // Open polylines have Count - 1 segments and closed ones have Count, the last wrapping
            // to pts[0]: four points give 3 or 4 segments. An empty open list gives -1, so the
            // loop does not run.
            int count = pts.Count;
            if (!closed)
            {
                count--;
            }
            for (int l = 0; l < count; l++)
            {
                Forming.VertexF next = l == pts.Count - 1 ? pts[0] : pts[l + 1];
                // A zero bulge means a straight edge; otherwise the edge is counted as an arc
                // built from its two ends and the bulge.
                if (pts[l].Bulge == 0)
                {
                    DrawLine(pts[l].Point, next.Point);
                    continue;
                }
                DrawArc(pts[l].Point, next.Point, pts[l].Bulge);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void DrawPolyline(IList<Forming.Pointf> pts, float width, bool closed)
        {
            if (ShouldSkip())
            {
                return;
            }
            if (searchMode > 1)
            {
                return;
            }
            int count = pts.Count;
            if (!closed)
            {
                count--;
            }
            for (int l = 0; l < count; l++)
            {
                // Same segment count and wrap rule as the vertex overload, with every edge
                // straight.
                Forming.Pointf next = l == pts.Count - 1 ? pts[0] : pts[l + 1];
                DrawLine(pts[l], next);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void DrawArc(Forming.Arcf arc)
        {
            if (ShouldSkip())
            {
                return;
            }
            if (searchMode > 1)
            {
                return;
            }
            int hit = bound.Intersect(arc);
            counts[hit]++;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void DrawArc(Forming.Pointf start, Forming.Pointf end, float bulge)
        {
            if (ShouldSkip())
            {
                return;
            }
            if (searchMode > 1)
            {
                return;
            }
            Forming.Arcf arc = new Forming.Arcf(start, end, bulge);

            // Here the arc tests the bound, while the Arcf overload asks the bound to test the
            // arc; both yield a class index.
            int hit = arc.Intersect(bound);
            counts[hit]++;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void FillCircle(Forming.Pointf center, float radius)
        {
            if (ShouldSkip())
            {
                return;
            }
            if (searchMode > 1)
            {
                return;
            }
            int hit = bound.IntersectDisc(center, radius);
            counts[hit]++;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Around(IList<Forming.VertexF> pts, int startIndex, int endIndex, float offset, float extra)
        {
            if (ShouldSkip())
            {
                return;
            }
            if (searchMode > 1)
            {
                return;
            }
            Forming.Around around = new Forming.Around(pts, startIndex, endIndex);
            // A span that Around reports as an error is not counted.
            if (around.isError)
            {
                return;
            }
            counts[around.Intersect(bound, offset)]++;
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        internal override void DrawPath(System.Drawing.Drawing2D.GraphicsPath path)
        {

        }
    }
}
