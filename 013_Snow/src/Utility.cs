/*
 * Holds static helpers used across Snow. These are Win32 imports for messages, window focus and a
 * file-open probe; degree–radian conversion; lenient number parsing; rounding to multiples;
 * polyline offsetting; rendering text to an RGB array; cursor images; integer-point geometry
 * tests; splitting a polygon into index triples; and small string and list utilities. Most members
 * keep no state. The cursors, Option and AssemblyS are created once when the class is first
 * initialized, and callers fill AssemblyS so that Newobject can search it.
 */
using Grand;
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.Runtime.InteropServices;

namespace Snow
{
    public static class Utility
    {
        /// <summary>
        /// The value _lopen returns on failure, which FileOccupy compares against.
        /// </summary>
        public static readonly IntPtr HFILE_ERROR = new IntPtr(-1);
        /// <summary>
        /// Flags combined in FileOccupy: open for reading and writing without denying sharing to
        /// other openers.
        /// </summary>
        public const int OF_READWRITE = 0x00000002;
        public const int OF_SHARE_DENY_NONE = 0x40;

        [DllImport("user32.dll", EntryPoint = "SendMessageA")]
        public static extern int SendMessage(IntPtr hwnd, int wMsg, IntPtr wParam, IntPtr lParam);
        [DllImport("user32", CharSet = CharSet.Ansi, SetLastError = true, ExactSpelling = true)]
        public static extern Int64 SetForegroundWindow(int hwnd);
        [DllImport("kernel32.dll")]
        public static extern IntPtr _lopen(string lpPathName, int iReadWrite);
        [DllImport("kernel32.dll")]
        public static extern bool CloseHandle(IntPtr hObject);

        /// <summary>
        /// GetCursor type 1 draws the cross lines, type 2 the small square and type 3 both. Size 10
        /// gives each cursor a 200×200 bitmap.
        /// </summary>
        internal static System.Windows.Forms.Cursor Cursor_1 = GetCursor(1, 10, 6);
        internal static System.Windows.Forms.Cursor Cursor_2 = GetCursor(2, 10, 6);
        internal static System.Windows.Forms.Cursor Cursor_3 = GetCursor(3, 10, 6);

        /// <summary>
        /// Example: Math.PI gives 180, and TOHU below undoes the conversion.
        /// </summary>
        public static double TODU(double a)
        {
            //转换成度
            return a * (180 / Math.PI);
        }
        public static double TOHU(double a)
        {
            return a * (Math.PI / 180);
        }
        /// <summary>
        /// Reads a leading number leniently. It skips leading blanks (tab, CR, LF, space and the
        /// full-width space), takes one sign, ignores blanks between digits and stops at the first
        /// other character, so "12 3kg" gives 123. Null, empty or digit-less text gives 0, and so
        /// does a result that overflows to infinity. Exponent syntax is not read.
        /// </summary>
        static public double Val(string InputStr)
        {
            if (InputStr == null)
                return (0);

            int bDigits = 0;  // 已读到的数字个数
            int cDigits = 0;  // 小数点后的数字个数

            int iDigits = 0;  // 小数点前的数字个数
            int nLen = InputStr.Length;
            double nResult = 0;


            char ch;
            int i = 0;
            //空格不处理
            for (; i < nLen - 1; i++)
            {
                ch = InputStr[i];
                if ((ch != '\t') && (ch != '\n') && (ch != '\r') && (ch != ' ') && ch != '　')
                    break;
            }

            if (i >= nLen)
                return 0;
            ch = InputStr[i];
            bool bUpflowed = false;
            bool bNegSign = false;

            double nResult2 = 0;
            // Only one sign is taken. A second sign character ends the number in the main loop.
            switch (ch)
            {
                case '-':
                    bNegSign = true;
                    i++;
                    break;
                case '+':
                    i++;
                    break;
            }
            bool bStop = false;
            while (!bStop && (i < nLen))
            {
                ch = InputStr[i];
                switch (ch)
                {
                    case '\t':
                    case '\n':
                    case '\r':
                    case ' ':
                    case '　':
                        i++;
                        break;
                    case '0':
                        // A zero is counted only after a nonzero digit or after the point. Leading
                        // zeros add nothing, but zeros after the point must be counted to get the
                        // scale right: "0.05" ends with bDigits 2.
                        if ((bDigits != 0) || (bUpflowed))
                        {
                            nResult = nResult * 10 + ch - '0';
                            bDigits++;
                        }
                        i++;
                        break;
                    case '1':
                    case '2':
                    case '3':
                    case '4':
                    case '5':
                    case '6':
                    case '7':
                    case '8':
                    case '9':
                        // Fraction digits are folded into the same integer, and the point's
                        // position is applied at the end. Example: "3.25" builds 325 with bDigits
                        // 3.
                        nResult = nResult * 10 + ch - '0';
                        i++;
                        bDigits++;
                        break;

                    // The first point records how many digits came before it. A second point ends
                    // this loop, and the loop below reads the digits after it.
                    case '.':
                        i++;
                        if (bUpflowed == false)
                        {
                            bUpflowed = true;
                            iDigits = bDigits;
                        }
                        else
                            bStop = true;
                        break;
                    default:
                        bStop = true;
                        break;
                }

            } // while

            //小数点开始识别
            if (bUpflowed)
            {
                // 求小数点后的位数
                cDigits = bDigits - iDigits;

                // Continues from where the first loop stopped. After a second point it reads
                // further digits into nResult2; after any other stopping character it ends at once
                // and nResult2 stays 0.
                bool bEnd = false;
                while (!bEnd && i < nLen)
                {
                    ch = InputStr[i];
                    switch (ch)
                    {
                        case '\t':
                        case '\n':
                        case '\r':
                        case ' ':
                        case '　':
                            i++;
                            break;
                        case '0':
                        case '1':
                        case '2':
                        case '3':
                        case '4':
                        case '5':
                        case '6':
                        case '7':
                        case '8':
                        case '9':
                            nResult2 = nResult2 * 10 + ch - '0';
                            i++;
                            break;
                        default:
                            bEnd = true;
                            break;
                    }
                } // while

                // The power of ten to apply is nResult2 minus the digits after the point. For
                // "3.25" that is 0 − 2, giving 325 × 10^-2 = 3.25.
                nResult2 -= cDigits;
                nResult *= Math.Pow(10, nResult2);
            } // if

            if (double.IsInfinity(nResult))
                return 0;

            if (bNegSign == true)
                nResult = -nResult;

            return (nResult);
        }
        public static void Swep<T>(ref T a, ref T b)
        {
            T x = a; a = b; b = x;
        }
        /// <summary>
        /// Returns the sign of u − w as 1, −1 or 0. A NaN on either side fails both tests and gives
        /// 0.
        /// </summary>
        public static int Three(double u, double w = 0)
        {
            if (u > w)
                return 1;
            if (u < w)
                return -1;
            return 0;
        }

        /// <summary>
        /// Rounds v to a multiple of rv. The remainder keeps v's sign, and once its share of rv
        /// reaches f the result moves one more step away from zero. With rv 5: 17 gives 15, 18
        /// gives 20 and −18 gives −20. With f 0, every non-multiple moves away from zero. An rv of
        /// 0 throws DivideByZeroException at the %.
        /// </summary>
        public static int Round(int v, int rv, double f = 0.5)
        {
            int lv = v % rv;
            int rd = v - lv;
            if (lv != 0 && Math.Abs(lv / (double)rv) >= f)
            {
                if (lv < 0) rd -= rv;
                else rd += rv;
            }

            return rd;
        }
        public static int Round(double v, int rv, double f = 0.5)
        {
            // The fraction is cut off before rounding, so 17.9 with rv 5 goes through 17 and gives
            // 15.
            return Utility.Round((int)v, rv, f);
        }

        /// <summary>
        /// Collects the signed decimals in the text, in order: "x=1.5;y=-2" gives [1.5, −2]. A bare
        /// ".5" yields 5, and exponents are not recognised as part of a number. Null, empty or
        /// number-free text gives null.
        /// </summary>
        public static double[] ToDoubleArray(string txt)
        {
            if (!string.IsNullOrEmpty(txt))
            {
                double[] ds = null;
                string pattern = @"([+-])?\d+(\.\d+)?";

                string str = txt;

                int i = 0;
                System.Text.RegularExpressions.Regex reg = new System.Text.RegularExpressions.Regex(pattern);
                while (System.Text.RegularExpressions.Regex.IsMatch(str, pattern))
                {
                    System.Text.RegularExpressions.Match mc = System.Text.RegularExpressions.Regex.Match(str, pattern);
                    if (ds == null) ds = new double[1];
                    if (ds.Length < i + 1)
                        Array.Resize<double>(ref ds, i + 1);
                    ds[i] = double.Parse(mc.Value);
                    i++;
                    // Replaces only the match just parsed with a space, so the next search finds
                    // the following number.
                    str = reg.Replace(str, " ", 1);
                }

                if (i == 0)
                    return null;
                return ds;
            }

            return null;
        }
        /// <summary>
        /// Renders txt in a 10-point font, blue on a solid background, drawn at offset (4,3) on a
        /// bitmap sized from MeasureText plus 4 extra rows. Returns the pixels as [row, column,
        /// R/G/B] with values from 0 to 255. Null or whitespace-only text gives null.
        /// </summary>
        internal static float[, ,] ToArray(string txt)
        {
            if (string.IsNullOrWhiteSpace(txt)) return null;

            var bp = new System.Drawing.Bitmap(5, 5);
            var g = System.Drawing.Graphics.FromImage(bp);
            var font = new System.Drawing.Font("宋体", 10);
            var size = System.Windows.Forms.TextRenderer.MeasureText(txt, font);

            bp = new System.Drawing.Bitmap((int)size.Width, (int)size.Height + 4);
            g = System.Drawing.Graphics.FromImage(bp);
            System.Drawing.SolidBrush b = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(199, 199, 220));
            System.Drawing.SolidBrush t = new System.Drawing.SolidBrush(System.Drawing.Color.Blue);

            g.FillRectangle(b, 0, 0, bp.Width, bp.Height);
            g.DrawString(txt, font, t, 4, 3);

            g.Dispose();
            font.Dispose();
            b.Dispose();
            t.Dispose();

            if (bp == null) return null;

            var bs = new float[bp.Height, bp.Width, 3];

            int i = 0;
            // Rows are written bottom-up: array row 0 holds the bitmap's last row.
            for (int y = bp.Height - 1; y > -1; y--)
            {
                for (int x = 0; x < bp.Width; x++)
                {
                    var c = bp.GetPixel(x, y);
                    bs[i, x, 0] = c.R;
                    bs[i, x, 1] = c.G;
                    bs[i, x, 2] = c.B;
                }
                i++;
            }

            bp.Dispose();

            return bs;
        }

        /// <summary>
        /// Shifts a polyline sideways by wide, moving each point along its segment's direction
        /// after Rotate90, and replaces each interior corner with the intersection of the two
        /// shifted segments. A point whose X and Y both differ by less than 1 from the previous
        /// input point is skipped. Fewer than two input points, a line with no longer step, or
        /// fewer than two results give null.
        /// </summary>
        public static Point2d[] OffsetPolyline(IList<Point2d> ps, double wide, double wc)
        {
            if (ps == null || ps.Count < 2) return null;

            var lps = new List<Point2d>();
            var sp = ps[0];
            var v0 = new Vector2d();
            lps.Add(ps[0]);

            var count = ps.Count - 1;
            // Trims trailing points that lie within 1 of their predecessor. A count of 0 means
            // every step is that short.
            for (; count > 0; count--)
            {
                if (!(Math.Abs(ps[count].X - ps[count - 1].X) < 1
                    && Math.Abs(ps[count].Y - ps[count - 1].Y) < 1))
                    break;
            }
            if (count == 0)
                return null;
            for (int i = 1; i <= count; i++)
            {
                var ep = ps[i];

                // This compares against the previous input point, not sp, so after a skip sp stays
                // at the last kept point.
                if (Math.Abs(ps[i].X - ps[i - 1].X) < 1
                    && Math.Abs(ps[i].Y - ps[i - 1].Y) < 1)
                    continue;

                var v2 = (ep - sp).Normal();
                // Until a second output point exists, the start point is only shifted by the first
                // kept segment's offset. After that, each new segment is joined to the previous
                // one.
                if (lps.Count > 1)
                {
                    // When |v0 * v2| exceeds 0.999998, the previous offset end is dropped instead
                    // of intersected, and the end appended below continues the run.
                    if (Math.Abs(v0 * v2) > 0.999998)
                        lps.RemoveAt(lps.Count - 1);
                    else
                    {
                        var p0 = sp + v0.Rotate90() * wide;
                        var p1 = sp + v2.Rotate90() * wide;
                        // The join point is where the previous segment's line through p0 meets the
                        // current segment's line through p1, both offset from sp.
                        lps[lps.Count - 1] = new Grand.Line2d(v0, p0).IntersectPoint(new Grand.Line2d(v2, p1));
                    }
                }
                else
                    lps[0] = lps[0] + v2.Rotate90() * wide;

                // Each kept segment appends its shifted end point, which the next segment's join
                // step may replace or remove.
                lps.Add(ep + v2.Rotate90() * wide);
                v0 = v2;

                sp = ps[i];
            }

            if (lps.Count < 2) return null;

            return lps.ToArray();
        }

        public static Vector2d? FormatVector2d(string txt)
        {
            // Matches the first "a,b" pair of signed decimals with nothing between the comma and
            // the numbers. "(3,-4.5)" gives (3, −4.5), while "3, 4" gives null. Val converts the
            // two parts.
            var pattern = @"(?<A>([+-])?\d+(\.\d+)?)([,])(?<B>([+-])?\d+(\.\d+)?)";

            if (System.Text.RegularExpressions.Regex.IsMatch(txt, pattern))
            {
                var match = System.Text.RegularExpressions.Regex.Match(txt, pattern);
                var x = Val(match.Groups["A"].Value);
                var y = Val(match.Groups["B"].Value);

                return new Vector2d(x, y);
            }
            return null;
        }

        private static System.Windows.Forms.Cursor GetCursor(int ty, int size, int box)
        {
            System.Windows.Forms.Cursor cs;

            // Draws on a transparent square bitmap of side 2·stp, where stp is size·10, or 50 when
            // ty is −3. Bit 1 of ty adds two lines through the centre, and bit 2 adds a square of
            // half-side box around it. With size 10 and box 6, the square runs from (94,94) to
            // (106,106).
            int stp = (ty == -3 ? 50 : (size * 10));
            var BP = new System.Drawing.Bitmap(stp * 2, stp * 2);
            var g = System.Drawing.Graphics.FromImage(BP);
            g.Clear(System.Drawing.Color.FromArgb(0, 0, 0, 0));
            var pen = new System.Drawing.Pen(System.Drawing.Color.Wheat);

            if ((ty & 1) == 1)
            {
                g.DrawLine(pen, 0, stp, BP.Width, stp);
                // Ends at BP.Width, which equals the height because the bitmap is square.
                g.DrawLine(pen, stp, 0, stp, BP.Width);
            }
            if ((ty & 2) == 2)
            {
                // Only g6[1] is computed, and the other corners reuse its coordinates. This works
                // because the square is centred on (stp, stp).
                var g6 = new System.Drawing.Point[4];
                g6[1] = new System.Drawing.Point(stp + box, stp - box);
                g6[0] = new System.Drawing.Point(g6[1].Y, g6[1].Y);
                g6[2] = new System.Drawing.Point(g6[1].X, g6[1].X);
                g6[3] = new System.Drawing.Point(g6[1].Y, g6[1].X);
                g.DrawPolygon(pen, g6);
            }
            cs = new System.Windows.Forms.Cursor(BP.GetHicon());
            pen.Dispose();
            g.Dispose();
            BP.Dispose();
            return cs;
        }

        /// <summary>
        /// Returns true when the file can't be opened for reading and writing with full sharing,
        /// which includes a locked file and a missing one. On success the handle is closed at once.
        /// </summary>
        public static bool FileOccupy(string filename)
        {
            var hfile = _lopen(filename, OF_READWRITE | OF_SHARE_DENY_NONE);
            if (hfile == HFILE_ERROR)
                return true;
            Utility.CloseHandle(hfile);
            return false;
        }

        /// <summary>
        /// 点包含判断(点是否在两点构成的矩形范围内)
        /// </summary>
        /// <param name="spt"></param>
        /// <param name="ept"></param>
        /// <param name="pt"></param>
        /// <returns></returns>
        internal static bool Contain(System.Drawing.Point spt, System.Drawing.Point ept, System.Drawing.Point pt)
        {
            // Bounds are inclusive and either corner may be the larger, so spt (5,5) with ept
            // (0,0) contains (0,3).
            if (pt.X < (spt.X < ept.X ? spt.X : ept.X)
                || pt.X > (spt.X > ept.X ? spt.X : ept.X)
                || pt.Y < (spt.Y < ept.Y ? spt.Y : ept.Y)
                || pt.Y > (spt.Y > ept.Y ? spt.Y : ept.Y))
                return false;

            return true;
        }

        /// <summary>
        /// Returns true when segments A and B cross or touch. They cross when each segment's
        /// endpoints lie strictly on opposite sides of the other. They touch when an endpoint lies
        /// on the other segment's line within its bounding box. Example: (0,0)–(4,4) and
        /// (0,4)–(4,0) give signs −1,+1 and +1,−1, so they cross.
        /// </summary>
        internal static bool LineAndLine(System.Drawing.Point sptA, System.Drawing.Point eptA, System.Drawing.Point sptB, System.Drawing.Point eptB)
        {
            int AtoB1, AtoB2, BtoA1, BtoA2;

            //计算向量差积
            AtoB1 = Position(sptA, eptA, sptB);
            AtoB2 = Position(sptA, eptA, eptB);
            BtoA1 = Position(sptB, eptB, sptA);
            BtoA2 = Position(sptB, eptB, eptA);

            if (AtoB1 * AtoB2 < 0 && BtoA1 * BtoA2 < 0) return true;

            if (AtoB1 == 0 && Contain(sptA, eptA, sptB)) return true;
            if (AtoB2 == 0 && Contain(sptA, eptA, eptB)) return true;
            if (BtoA1 == 0 && Contain(sptB, eptB, sptA)) return true;
            if (BtoA2 == 0 && Contain(sptB, eptB, eptA)) return true;

            return false;
        }

        internal static int Position(System.Drawing.Point spt, System.Drawing.Point ept, System.Drawing.Point Pt)
        {

            // The sign of (Pt − spt).X·(ept − spt).Y − (ept − spt).X·(Pt − spt).Y. Example: spt
            // (0,0), ept (1,0) and Pt (0,1) give −1, and a point on the line gives 0.
            int state = (Pt.X - spt.X) * (ept.Y - spt.Y) - (ept.X - spt.X) * (Pt.Y - spt.Y);

            int rvalue;
            if (state > 0)
                rvalue = +1;
            else if (state < 0)
                rvalue = -1;
            else
                rvalue = 0;

            return rvalue;
        }

        /// <summary>
        /// A parity test that walks the edges p1→p2, p2→p3 and p3→p1 as A→B. It flips wn for each
        /// edge that crosses pt's row to the right of pt, so an odd count means inside. A point
        /// found on a vertex, on a horizontal edge or on an edge line (w 0) returns true at once.
        /// </summary>
        internal static bool PointInTriangle(System.Drawing.Point p1, System.Drawing.Point p2, System.Drawing.Point p3, System.Drawing.Point pt)
        {
            int wn = 0;
            System.Drawing.Point A = p1;
            int i = 0;
            System.Drawing.Point B;
            for (i = 1; i <= 3; i++)
            {
                System.Drawing.Point c;
                if (i == 3)
                    c = p1;
                else
                    c = (i == 1) ? p2 : p3;
                B = c;
                if (B.Y == pt.Y)
                {
                    if (B.X == pt.X) return true;
                    if (A.Y == pt.Y)
                    {
                        var j = (B.X <= pt.X) ? 0 : 1;
                        var k = (A.X < pt.X) ? 1 : 0;
                        if (j == k) return true;
                    }
                }
                // j1 and k1 differ when one end of the edge is below pt's row and the other is at
                // or above it, meaning the edge crosses that row.
                var j1 = (A.Y >= pt.Y) ? 0 : 1;
                var k1 = (B.Y < pt.Y) ? 1 : 0;
                if (j1 != k1)
                {
                    if (A.X >= pt.X)
                    {
                        // With both ends to the right, the crossing is right of pt without further
                        // testing.
                        if (B.X > pt.X) wn = 1 - wn;
                        else
                        {
                            // The ends straddle pt: the sign of w, taken with the edge's
                            // direction, tells whether the crossing is right of pt. Example: for
                            // triangle (0,0),(4,0),(0,4) and pt (1,1), edge (4,0)→(0,4) gives w 8,
                            // s 1 and t 1 and flips wn. Edge (0,4)→(0,0) lies to the left, and
                            // (0,0)→(4,0) doesn't cross, so wn ends at 1 and the point is inside.
                            var w = (A.X - pt.X) * (B.Y - pt.Y) - (B.X - pt.X) * (A.Y - pt.Y);
                            if (w == 0) return true;
                            var s = (w <= 0) ? 0 : 1;
                            var t = (B.Y > A.Y) ? 1 : 0;
                            if (s == t) wn = 1 - wn;
                        }
                    }
                    else
                    {
                        // With A left of pt, only an edge whose B lies to the right can cross on
                        // pt's right side.
                        if (B.X > pt.X)
                        {
                            var w = (A.X - pt.X) * (B.Y - pt.Y) - (B.X - pt.X) * (A.Y - pt.Y);
                            if (w == 0) return true;
                            var s = (w <= 0) ? 0 : 1;
                            var t = (B.Y > A.Y) ? 1 : 0;
                            if (s == t) wn = 1 - wn;
                        }
                    }
                }
                A = B;
            }//for
            if (wn == 0) return false;
            return true;
        }


        /// <summary>
        /// 细分模型求法
        /// </summary>
        /// <param name="pts"></param>
        /// <returns></returns>
        public static int[] Subdivision(IList<Point3d> pts)
        {
            // Splits the points, taken as one contour, into triangles through the gluTess calls.
            // Returns indices into pts, three per triangle, such as [0,1,2, 0,2,3]. Returns null
            // when no triangle is produced, which includes fewer than three points.
            var su = new _Subdivision(pts);
            if (su.Trians.Count == 0) return null;
            return su.Trians.ToArray();
        }

        /// <summary>
        /// Rebuilds triangles from the begin, vertex and end callbacks: Mode holds the current
        /// primitive type, Pot the pending vertex indices, and Count how many of Pot's three slots
        /// are filled.
        /// </summary>
        private class _Subdivision
        {
            IList<Point3d> Points;

            uint Mode = 0;
            int Count = 0;
            int[] Pot = new int[3];

            public List<int> Trians = new List<int>();

            public _Subdivision(IList<Point3d> pts)
            {
                Points = pts;

                FillPolygon();
            }

            private void glBegin(uint mode)
            {
                Mode = mode;
            }

            private void Vertex3D(IntPtr dt)
            {
                // Recovers the index that FillPolygon passed with the vertex. Once three indices
                // are held, a triangle is emitted. For GL_TRIANGLES the window then empties. For a
                // strip it slides by one, so 0,1,2,3 gives 0,1,2 and 1,2,3. For a fan the first
                // index stays, so 0,1,2,3 gives 0,1,2 and 0,2,3. In the strip and fan cases Count
                // stays 2, so every later vertex completes a triangle.
                var v = dt.ToInt32();
                Pot[Count] = v;

                if (Count > 1)
                {
                    // AddRange copies the three current ints, so later changes to Pot don't alter
                    // triangles already emitted.
                    Trians.AddRange(Pot);

                    if (Mode == GL.GL_TRIANGLES)
                    {
                        Count = 0;
                    }
                    else if (Mode == GL.GL_TRIANGLE_STRIP)
                    {
                        Pot[0] = Pot[1];
                        Pot[1] = Pot[2];
                    }
                    else if (Mode == GL.GL_TRIANGLE_FAN)
                    {
                        Pot[1] = Pot[2];
                    }
                }
                else
                    Count++;
            }

            private void glEnd()
            {
                // Resetting Count here keeps a partial primitive from leaking into the next one.
                Mode = 0;
                Count = 0;
            }


            private void FillPolygon()
            {
                if (Points == null || Points.Count < 3)
                    return;

                IntPtr tobj = GL.gluNewTess();

                var cbBegin = new GL.Call_Begin(glBegin);
                var cbVertex = new GL.Call_Vertex(Vertex3D);
                var cbEnd = new GL.Call_End(glEnd);
                GL.gluTessCallback(tobj, GL.GLU_TESS_BEGIN, cbBegin);
                GL.gluTessCallback(tobj, GL.GLU_TESS_VERTEX, cbVertex);
                GL.gluTessCallback(tobj, GL.GLU_TESS_END, cbEnd);


                GL.gluTessBeginPolygon(tobj, IntPtr.Zero);
                GL.gluTessBeginContour(tobj);
                for (int i = 0; i < Points.Count; i++)
                {
                    var p = Points[i];
                    // Each point's position in Points goes in as its vertex data, which Vertex3D
                    // reads back as the index.
                    GL.gluTessVertex(tobj, new double[] { p.X, p.Y, p.Z }, new IntPtr(i));
                }

                GL.gluTessEndContour(tobj);
                GL.gluTessEndPolygon(tobj);
                GL.gluDeleteTess(tobj);
                // Keeps the callback delegates reachable until after gluDeleteTess, so the garbage
                // collector can't reclaim them while the tessellation calls may still use them.
                GC.KeepAlive(cbBegin);
                GC.KeepAlive(cbVertex);
                GC.KeepAlive(cbEnd);
            }
        }


        /// <summary>The program's settings file, Option.ini beside the program.</summary>
        public static readonly OptionFile Option = new OptionFile(System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "Option.ini"));

        /// <summary>Assemblies the host loaded plug-ins from; Newobject looks in them too.</summary>
        public static readonly List<System.Reflection.Assembly> AssemblyS = new List<System.Reflection.Assembly>();

        /// <summary>A new instance of the named type from Snow or a plug-in assembly; null when no
        /// such type exists.</summary>
        public static object Newobject(string fullName)
        {
            // Snow's own assembly is searched first, then the plug-in assemblies in list order,
            // and the first match wins. Activator.CreateInstance needs a public parameterless
            // constructor and throws otherwise.
            foreach (var a in new[] { typeof(Utility).Assembly }.Concat(AssemblyS))
            {
                var t = a.GetType(fullName);
                if (t != null) return Activator.CreateInstance(t);
            }
            return null;
        }

        /// <summary>Bars at spacing jj across len: the spaces, a part space counting once it
        /// passes k of a spacing, plus the first bar.</summary>
        public static int GetSL(int len, int jj, double k = 0)
        {
            // Example: len 1000 with jj 300 leaves 100 over. With k 0 the remainder counts, giving
            // 4 spaces and 5 bars. With k 0.5 it doesn't, because 100 ≤ 150, giving 4. len 0 gives
            // 1, and jj ≤ 0 or len < 0 gives 0.
            if (jj <= 0 || len < 0) return 0;
            int n = len / jj;
            if (len - n * jj > k * jj) n++;
            return n + 1;
        }

        /// <summary>A length in whole units: rounded, or rounded up when up is set.</summary>
        public static int GetLen_1(double len, bool up = false)
        {
            // Subtracting 1e-9 keeps a value a hair above a whole number, such as 2.0000000001,
            // from rounding up to 3. Without up, 2.5 gives 3 and −2.5 gives −3.
            return up ? (int)Math.Ceiling(len - 1e-9) : (int)Math.Round(len, MidpointRounding.AwayFromZero);
        }

        /// <summary>Takes the first text between start and end out of txt (both marks with it)
        /// and returns it; "" when there is none.</summary>
        public static string Extract(ref string txt, string start, string end)
        {
            // Example: txt "a[b]c" with "[" and "]" returns "b" and leaves "ac". The end mark is
            // searched only after the start mark, and when either mark is missing txt is left
            // unchanged.
            int a = txt.IndexOf(start, StringComparison.Ordinal);
            if (a < 0) return "";
            int b = txt.IndexOf(end, a + start.Length, StringComparison.Ordinal);
            if (b < 0) return "";
            string r = txt.Substring(a + start.Length, b - a - start.Length);
            txt = txt.Remove(a, b + end.Length - a);
            return r;
        }

        /// <summary>Moves the items that match f out of ls, returning them in order.</summary>
        public static List<T> WhereAndRemove<T>(this List<T> ls, Func<T, bool> f)
        {
            // f runs twice per item, once to select and once to remove, so it must give the same
            // answer both times.
            var r = ls.Where(f).ToList();
            ls.RemoveAll(x => f(x));
            return r;
        }

        /// <summary>The first item that f accepts, in v; false, v untouched, when none does.</summary>
        public static bool GetFirst<T>(this List<T> ls, Func<T, bool> f, ref T v)
        {
            int i = ls.FindIndex(x => f(x));
            if (i < 0) return false;
            v = ls[i];
            return true;
        }

        public static bool isInteger(string txt)
        {
            int v;
            // Surrounding blanks and a leading sign are accepted, but only values within int
            // range, so "+5" is true while "1.5" and "3000000000" are false.
            return txt != null && int.TryParse(txt.Trim(), out v);
        }

        /// <summary>True when a sorts after b, numbers within the names compared by value
        /// ("Q10" after "Q9").</summary>
        public static bool MCompare(string a, string b)
        {
            // Splits each name into alternating digit and non-digit runs and compares them pair by
            // pair. Two numeric runs are compared by value when both fit a long, and any other
            // pair is compared ordinally. If one name's runs are a prefix of the other's, the
            // longer name sorts after. Equal names give false either way, as do "A07" and "A7".
            var re = new System.Text.RegularExpressions.Regex(@"\d+|\D+");
            var x = re.Matches(a ?? "").Cast<System.Text.RegularExpressions.Match>().Select(m => m.Value).ToList();
            var y = re.Matches(b ?? "").Cast<System.Text.RegularExpressions.Match>().Select(m => m.Value).ToList();
            for (int i = 0; i < Math.Min(x.Count, y.Count); i++)
            {
                long p, q;
                int c = long.TryParse(x[i], out p) && long.TryParse(y[i], out q) ? p.CompareTo(q) : string.CompareOrdinal(x[i], y[i]);
                if (c != 0) return c > 0;
            }
            return x.Count > y.Count;
        }
    }
}
