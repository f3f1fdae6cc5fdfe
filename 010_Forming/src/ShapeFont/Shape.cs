/*
 * Turns the byte-coded geometry of SHX font shapes into vector paths. A Shape holds one shape's
 * code bytes. On request it runs them through a new ShapePlotter in horizontal or vertical mode,
 * and it caches the resulting path and final position for each mode. Plot walks the bytes: values
 * below 16 go to a handler table, and each handler returns how many bytes it used, while larger
 * bytes encode short moves. Handlers drive the plotter, which keeps position, scale, pen state, a
 * saved-position stack and a one-shot suppression flag, and which emits lines and cubic curves.
 * Subshape calls re-enter Plot, guarded by a per-thread list of shapes in progress.
 */
namespace ShapeFont
{
    using System;
    using System.Collections.Generic;
    using System.Text;
    using Forming;
    using Fonts;
    using Models;
    using Shapes;

    /// <summary>
    /// One shape of an ShxFont: its number, character, name and code bytes, plus paths built lazily
    /// from those bytes.
    /// </summary>
    internal class Shape
    {
        /// <summary>
        /// Plot advances only by a handler's return value, so each handler must return its
        /// command's full encoded length even when the command is suppressed.
        /// </summary>
        private delegate int ShapeCommand(ShapePlotter plotter, byte[] geometry, int offset);

        /// <summary>
        /// One eighth of a turn in radians; octant numbers times this give arc start angles and
        /// sweeps.
        /// </summary>
        private const float octantAngle = 0.78539819f;
        private const float maxBulge = 127f;

        /// <summary>
        /// Indexed by the low nibble of a vector byte. The components lie on a square rather than a
        /// circle, so index 2 steps (1, 1) and is not normalised.
        /// </summary>
        private static readonly Vectorf[] directions = new Vectorf[]
        {
            new Vectorf(1f, 0f),
            new Vectorf(1f, 0.5f),
            new Vectorf(1f, 1f),
            new Vectorf(0.5f, 1f),
            new Vectorf(0f, 1f),
            new Vectorf(-0.5f, 1f),
            new Vectorf(-1f, 1f),
            new Vectorf(-1f, 0.5f),
            new Vectorf(-1f, 0f),
            new Vectorf(-1f, -0.5f),
            new Vectorf(-1f, -1f),
            new Vectorf(-0.5f, -1f),
            new Vectorf(0f, -1f),
            new Vectorf(0.5f, -1f),
            new Vectorf(1f, -1f),
            new Vectorf(1f, -0.5f),
        };

        /// <summary>
        /// Indexed directly by opcode 0–15, so the order must match the byte codes.
        /// </summary>
        private static readonly ShapeCommand[] handlers = new ShapeCommand[]
        {
            new ShapeCommand(Handler_NoOp),
            new ShapeCommand(Handler_PenDown),
            new ShapeCommand(Handler_PenUp),
            new ShapeCommand(Handler_DivideScale),
            new ShapeCommand(Handler_MultiplyScale),
            new ShapeCommand(Handler_PushPoint),
            new ShapeCommand(Handler_PopPoint),
            new ShapeCommand(Handler_ExecuteSubshape),
            new ShapeCommand(Handler_JumpVector),
            new ShapeCommand(Handler_JumpVectors),
            new ShapeCommand(Handler_DrawOctant),
            new ShapeCommand(Handler_DrawArc),
            new ShapeCommand(Handler_ArcVector),
            new ShapeCommand(Handler_ArcVectors),
            new ShapeCommand(Handler_VerticalOnly),
            new ShapeCommand(Handler_NotImplemented),
        };

        private readonly ushort shapenumber;
        private readonly char mnemonic;
        private readonly string name;
        private readonly byte[] data;
        private readonly ShxFont font;

        /// <summary>
        /// shapeStart caches the horizontal path (vertical = false) and shapeEnd the vertical one,
        /// with ptStart and ptEnd as their final positions. Each stays null until GetPath first
        /// builds that mode.
        /// </summary>
        private GeneralShape shapeStart, shapeEnd;
        private Pointf ptStart, ptEnd;

        /// <summary>
        /// Shapes being plotted on this thread, used to detect a shape that reaches itself through
        /// subshape calls. A field initialiser would not run on each thread, so Plot creates the
        /// list on first use.
        /// </summary>
        [ThreadStatic]
        private static List<Shape> plotting;

        internal ushort GetCode()
        {
            return shapenumber;
        }

        internal char GetCharacter()
        {
            return mnemonic;
        }

        internal float GetWidth()
        {
            // Returns the font's Above value, not a measurement of this shape.
            return font.Above;
        }

        internal string GetName()
        {
            return name;
        }

        /// <summary>
        /// Final position after horizontal plotting; the horizontal path is built and cached on the
        /// first call.
        /// </summary>
        internal Pointf GetForwardEndPoint()
        {
            if (shapeStart != null)
                return ptStart;
            Pointf end;
            GetPath(false, out end);
            return end;
        }

        /// <summary>
        /// Final position after vertical plotting; the vertical path is built and cached on the
        /// first call.
        /// </summary>
        internal Pointf GetReverseEndPoint()
        {
            if (shapeEnd != null)
                return ptEnd;
            Pointf end;
            GetPath(true, out end);
            return end;
        }

        internal Shape(ShxFont f, ushort sn, char mn, string d, byte[] g)
        {
            font = f;
            shapenumber = sn;
            mnemonic = mn;
            name = d;
            data = g;
        }

        /// <summary>
        /// Runs Plot at most once per mode and then serves the cached path and end point. If Plot
        /// throws, the cache stays null, so a later call tries again.
        /// </summary>
        internal GeneralShape GetPath(bool vertical, out Pointf end)
        {
            GeneralShape s;
            if (vertical)
            {
                if (shapeEnd == null)
                {
                    ShapePlotter lpl = CreatePlotter(vertical);
                    shapeEnd = lpl.GetPath();
                    ptEnd = lpl.GetPosition();
                }
                s = shapeEnd;
                end = ptEnd;
            }
            else
            {
                if (shapeStart == null)
                {
                    ShapePlotter lpl = CreatePlotter(vertical);
                    shapeStart = lpl.GetPath();
                    ptStart = lpl.GetPosition();
                }
                s = shapeStart;
                end = ptStart;
            }
            return (s);
        }

        /// <summary>
        /// Each plotter starts at the origin with scale 1 and the pen down, so the path is in shape
        /// units relative to the shape's own start.
        /// </summary>
        private ShapePlotter CreatePlotter(bool vertical)
        {
            ShapePlotter plotter = new ShapePlotter(font, vertical);
            Plot(plotter);
            return plotter;
        }

        private void Plot(ShapePlotter plotter)
        {
            if (plotting == null)
                plotting = new List<Shape>();
            // Finding this shape already in the list means a subshape chain has led back to it,
            // and throwing stops endless recursion. The check sits before the try, so the finally
            // block does not remove an entry this call never added.
            if (plotting.Contains(this))
                throw new Exception("形状 " + shapenumber + " 循环引用 文件 " + font.FileName + ".");
            plotting.Add(this);
            try
            {
                int offset = 0;
                while (offset < data.Length)
                {
                    byte command = data[offset];
                    // Bytes 0–15 are opcodes; the handler's return value moves offset past the
                    // opcode's operands.
                    if (command < 16)
                    {
                        ShapeCommand handler = handlers[command];
                        offset += handler(plotter, data, offset);
                    }
                    else
                    {
                        // Any other byte is a one-byte vector: the high nibble is the length
                        // (1–15) and the low nibble the direction. For example, 0x34 moves 3 units
                        // along (0, 1), and 0x1A moves 1 unit along (−1, −1).
                        float length = command >> 4 & 15;
                        Vectorf direction = directions[command & 15];
                        // A preceding vertical-only opcode skips this move, but the byte is still
                        // consumed.
                        if (plotter.ConsumeSuppression())
                            plotter.MoveBy(length * direction.X, length * direction.Y);
                        offset++;
                    }
                }
            }
            finally
            {
                // Removing the shape in finally keeps the list correct when a handler throws, so
                // later plots on this thread are not reported as cycles.
                plotting.Remove(this);
            }
        }

        #region ShapePlotter opcode handlers...
        /// <summary>Read the command out of the front of geometry[offset..],
        ///  perform the associated operation(s), and return the size, in bytes,
        ///  of the command.</summary>
        static int Handler_NoOp(ShapePlotter plotter, byte[] geometry, int offset)
        {
            return 1;
        }

        static int Handler_PenDown(ShapePlotter plotter, byte[] geometry, int offset)
        {
            // ConsumeSuppression both tests and clears the flag, so only the one suppressed
            // command is skipped.
            if (plotter.ConsumeSuppression())
                plotter.SetPenDown(true);
            return 1;
        }

        static int Handler_PenUp(ShapePlotter plotter, byte[] geometry, int offset)
        {
            if (plotter.ConsumeSuppression())
                plotter.SetPenDown(false);
            return 1;
        }

        static int Handler_DivideScale(ShapePlotter plotter, byte[] geometry, int offset)
        {
            // The operand is read as signed, so bytes 128–255 act as −128…−1.
            if (plotter.ConsumeSuppression())
                plotter.DivideScale((sbyte)geometry[offset + 1]);
            return 2;
        }

        static int Handler_MultiplyScale(ShapePlotter plotter, byte[] geometry, int offset)
        {
            if (plotter.ConsumeSuppression())
                plotter.MultiplyScale((sbyte)geometry[offset + 1]);
            return 2;
        }

        static int Handler_PushPoint(ShapePlotter plotter, byte[] geometry, int offset)
        {
            if (plotter.ConsumeSuppression())
                plotter.SavePosition();
            return 1;
        }

        static int Handler_PopPoint(ShapePlotter plotter, byte[] geometry, int offset)
        {
            // Positions come back in last-in-first-out order; popping with nothing saved makes
            // Stack.Pop throw.
            if (plotter.ConsumeSuppression())
                plotter.RestorePosition();
            return 1;
        }

        static int Handler_ExecuteSubshape(ShapePlotter plotter, byte[] geometry, int offset)
        { /// <remarks>Fairly slow, but is rare.</remarks>
            // Nesting is raised for the whole call, so while a subshape draws into this plotter
            // IsDrawing is false and its vertical-only commands are skipped.
            plotter.EnterNesting();
            ShxFont font = plotter.GetFont();
            int subsize;
            // Unifont fonts give the subshape as a two-byte big-endian code, three bytes in all.
            // Other fonts use one byte, or a zero byte that starts the eight-byte extended form.
            if (font.Type == FontType.Unifont)
            {
                char subletter = Convert.ToChar((geometry[offset + 1] << 8) + geometry[offset + 2]);
                Shape subshape = font.GetShape(subletter);
                if (subshape == null)
                    throw new Exception("没有形状 " + subletter + " 文件 " + font.FileName + ".");
                // The subshape draws into this same plotter, so its position, scale, pen and stack
                // changes carry on after it returns. When suppressed, only the operand bytes are
                // skipped.
                if (plotter.ConsumeSuppression())
                    subshape.Plot(plotter);
                subsize = 3;
            }
            else if (geometry[offset + 1] != 0)
            {
                char subletter = Convert.ToChar(geometry[offset + 1]);
                Shape subshape = font.GetShape(subletter);
                if (subshape == null)
                    throw new Exception("没有形状 " + subletter + " 文件 " + font.FileName + ".");
                if (plotter.ConsumeSuppression())
                    subshape.Plot(plotter);
                subsize = 2;
            }
            else
            {
                // Extended form: bytes 2–3 hold the big-endian shape code, 4–5 the origin X and Y,
                // and 6–7 a target width and height measured against the font's Width and Height.
                ushort subcode = (ushort)(geometry[offset + 2] << 8 | geometry[offset + 3]);
                Shape subshape = font.GetShape(subcode);
                if (subshape == null)
                    throw new Exception("没有形状 " + subcode + " 文件 " + font.FileName);
                if (plotter.ConsumeSuppression())
                {
                    // This subshape is plotted separately from the origin in horizontal mode, then
                    // scaled and moved to its origin. Its path is appended unconnected, and this
                    // plotter's position is unchanged.
                    ShapePlotter sub = subshape.CreatePlotter(false);
                    int originX = geometry[offset + 4];
                    int originY = geometry[offset + 5];
                    // For example, a width byte of 10 in a font whose Width is 20 halves every X
                    // coordinate of the subshape.
                    float scaleX = (float)geometry[offset + 6] / (float)font.Width;
                    float scaleY = (float)geometry[offset + 7] / (float)font.Height;
                    Pointf[] pts = sub.GetPath().Points();
                    for (int i = 0; i < sub.GetPath().PointCount(); i++)
                        pts[i] = new Pointf(originX + scaleX * pts[i].X, originY + scaleY * pts[i].Y);
                    plotter.AppendPath(sub.GetPath(), false);
                }
                subsize = 8;
            }
            plotter.ExitNesting();
            return subsize;
        }

        static int Handler_JumpVector(ShapePlotter plotter, byte[] geometry, int offset)
        {
            // Signed bytes, so each step is −128…127 units before scaling.
            if (plotter.ConsumeSuppression())
            {
                sbyte dx = (sbyte)geometry[offset + 1];
                sbyte dy = (sbyte)geometry[offset + 2];
                plotter.MoveBy(dx, dy);
            }
            return 3;
        }

        static int Handler_JumpVectors(ShapePlotter plotter, byte[] geometry, int offset)
        {
            // Suppression is consumed once for the whole list. The loop still walks every pair
            // while suppressed, so the returned length stays right.
            bool pen = plotter.ConsumeSuppression();
            int i = offset + 1;
            for (; geometry[i] != 0 || geometry[i + 1] != 0; i += 2)
                if (pen)
                {
                    sbyte dx = (sbyte)geometry[i];
                    sbyte dy = (sbyte)geometry[i + 1];
                    plotter.MoveBy(dx, dy);
                }
            // Counts the opcode, the pairs and the two-byte (0,0) terminator. At offset 0, with
            // one pair in bytes 1–2 and the terminator at 3–4, i ends at 3 and the result is 5.
            return 2 + i - offset;
        }

        static int Handler_DrawOctant(ShapePlotter plotter, byte[] geometry, int offset)
        {
            if (plotter.ConsumeSuppression())
            {
                // Byte 1 is the radius; bits 4–6 of byte 2 give the start octant.
                int radius = geometry[offset + 1];
                int oct = (geometry[offset + 2] >> 4) & 7;
                sbyte ccmod = (sbyte)geometry[offset + 2];
                // The sign bit selects clockwise travel, and the low three bits give the octant
                // count. For example, 0xC3 gives start octant 4 and a count of −3. A zero count
                // becomes 8, a full turn of 8 × octantAngle = 6.283…
                int cmod = ccmod < 0 ? -(ccmod & 7) : (ccmod & 7);
                if (cmod == 0)
                    cmod = 8;

                plotter.DrawArc(radius, oct * octantAngle, cmod * octantAngle);
            }
            return 3;
        }

        static int Handler_DrawArc(ShapePlotter plotter, byte[] geometry, int offset)
        {
            if (plotter.ConsumeSuppression())
            {
                // Bytes 1 and 2 are start and end offsets within an octant, scaled to radians, so
                // 255 gives about 0.782, just under one octant. Bytes 3–4 are a big-endian radius,
                // and byte 5 packs octant and count as for opcode 10.
                float r1 = 0.003067962f * geometry[offset + 1];
                float r2 = 0.003067962f * geometry[offset + 2];
                int radius = (geometry[offset + 3] << 8) + geometry[offset + 4];
                int oct = (geometry[offset + 5] >> 4) & 7;
                sbyte ccmod = (sbyte)geometry[offset + 5];
                int cmod = ccmod < 0 ? -(ccmod & 7) : (ccmod & 7);
                float start, sweep;

                // Counterclockwise: r1 moves the start forward and is taken off the sweep, and a
                // nonzero r2 replaces the last whole octant. Example: octant 1, count 2, r1 = r2 =
                // 0 gives start π/4 and sweep π/2.
                if (ccmod >= 0)
                {
                    start = octantAngle * oct + r1;
                    sweep = r2 == 0 ? octantAngle * cmod - r1 : (cmod - 1) * octantAngle - r1 + r2;
                    // A negative result is wrapped into a positive sweep by adding a full turn.
                    if (sweep < 0)
                        sweep += 6.283185f;
                }
                else
                {
                    // Clockwise mirror: the offsets are subtracted from the start, and the sweep
                    // is negative, reduced by a full turn if it comes out positive.
                    start = octantAngle * oct - r1;
                    sweep = r2 == 0 ? octantAngle * cmod + r1 : (cmod + 1) * octantAngle + r1 - r2;
                    if (sweep > 0)
                        sweep -= 6.283185f;
                }
                // Unlike opcode 10, a zero count is not turned into a full circle. A zero sweep
                // draws nothing and leaves the position unchanged.
                if (sweep != 0)
                    plotter.DrawArc(radius, start, sweep);
            }
            return 6;
        }

        static int Handler_ArcVector(ShapePlotter plotter, byte[] geometry, int offset)
        {
            if (plotter.ConsumeSuppression())
            {
                float x = (sbyte)geometry[offset + 1];
                float y = (sbyte)geometry[offset + 2];
                // A signed byte over 127 maps −127…127 onto −1…1. A value of 0 gives a straight
                // line and ±1 a semicircle.
                float bulge = (sbyte)geometry[offset + 3] / 127.0f;
                plotter.DrawBulge(x, y, bulge);
            }
            return 4;
        }

        static int Handler_ArcVectors(ShapePlotter plotter, byte[] geometry, int offset)
        {
            bool pen = plotter.ConsumeSuppression();
            int i = offset + 1;
            // Each entry is three bytes (dx, dy, bulge), and the list ends at a two-byte (0,0).
            // With one entry at 1–3 the terminator is at 4–5, i ends at 4 and the length is 6.
            for (; geometry[i] != 0 || geometry[i + 1] != 0; i += 3)
                if (pen)
                {
                    float x = (sbyte)geometry[i];
                    float y = (sbyte)geometry[i + 1];
                    float bulge = (sbyte)geometry[i + 2] / 127.0f;
                    plotter.DrawBulge(x, y, bulge);
                }
            return 2 + i - offset;
        }

        static int Handler_VerticalOnly(ShapePlotter plotter, byte[] geometry, int offset)
        {
            // Outside top-level vertical plotting, the next command is skipped. At top level in
            // vertical mode this opcode is a one-byte no-op.
            if (!plotter.IsDrawing())
                plotter.SetSuppressed(true);
            return 1;
        }

        private static int Handler_NotImplemented(ShapePlotter plotter, byte[] geometry, int offset)
        {
            // Opcode 15 ends plotting with an exception that propagates out of GetPath.
            throw new Exception("未知的SHX形状命令");
        }
        #endregion

        /// 1:1 code map
        internal static char DecodeCode(Encoding cp, ushort shapenumber)
        {
            // High byte first, so 0x0041 becomes {0x00, 0x41}.
            byte[] code = { (byte)(shapenumber >> 8 & 0xff), (byte)(shapenumber & 0xff) };
            return DecodeChar(cp, code, 0, 2);
        }

        internal static char DecodeChar(Encoding cp, byte[] code, int index, int count)
        {
            char[] chars = cp.GetChars(code, index, count);
            char c = chars[0];
            // A single-byte encoding decodes the leading zero as '\0' before the real character,
            // so the last char is taken instead. For example, {0x00, 0x41} in ASCII gives '\0','A'
            // and returns 'A'.
            if (c == '\0' && chars.Length > 1)
                c = chars[chars.Length - 1];
            return c;
        }

        /// <summary>
        /// Pen state for one plotting run. CreatePlotter makes a new one each time, and subshapes
        /// plotted with Plot share it.
        /// </summary>
        private class ShapePlotter
        {
            private readonly bool vertical;
            /// <summary>
            /// Depth of subshape calls sharing this plotter; IsDrawing requires it to be 0.
            /// </summary>
            private int nesting;
            private readonly Stack<Pointf> positions;
            private bool penDown;
            private float scale;
            private Pointf position;
            /// <summary>
            /// One-shot flag set by the vertical-only opcode and cleared by the next
            /// ConsumeSuppression.
            /// </summary>
            private bool suppressed;
            private readonly ShxFont font;
            private readonly GeneralShape path;
            /// <summary>
            /// Whether the path has a MoveTo for the current run of drawing. Clearing it makes the
            /// next drawn segment open a new subpath at the current position.
            /// </summary>
            private bool started;

            internal Pointf GetPosition()
            {
                return position;
            }

            internal bool IsPenDown()
            {
                return penDown;
            }

            internal void SetPenDown(bool down)
            {
                penDown = down;
                // Any pen change, even from down to down, forces a fresh MoveTo before the next
                // line or arc.
                started = false;
            }

            internal bool IsDrawing()
            {
                return nesting == 0 && vertical;
            }

            internal bool IsSuppressed()
            {
                return suppressed;
            }

            internal void SetSuppressed(bool value)
            {
                suppressed = value;
            }

            /// <summary>
            /// Returns whether the current command should run and resets the flag, so suppression
            /// covers exactly one command.
            /// </summary>
            internal bool ConsumeSuppression()
            {
                bool run = !suppressed;
                suppressed = false;
                return run;
            }

            internal GeneralShape GetPath()
            {
                return path;
            }

            internal ShxFont GetFont()
            {
                return font;
            }

            internal ShapePlotter(ShxFont f, bool v)
            {
                font = f;
                vertical = v;
                positions = new Stack<Pointf>();
                scale = 1f;
                path = new GeneralShape();
                position = new Pointf(0f, 0f);
                // The pen starts down, so moves before any pen-up opcode draw.
                SetPenDown(true);
            }

            internal void EnterNesting()
            {
                nesting++;
            }

            internal void ExitNesting()
            {
                nesting--;
            }

            internal void SavePosition()
            {
                positions.Push(position);
            }

            internal void RestorePosition()
            {
                position = positions.Pop();
                // The path is not joined across the jump; the next drawn segment starts a new
                // subpath at the restored point.
                started = false;
            }

            internal void MultiplyScale(float factor)
            {
                scale *= factor;
            }

            internal void DivideScale(float divisor)
            {
                scale /= divisor;
            }

            internal void MoveBy(float dx, float dy)
            {
                // Offsets are multiplied by the current scale, and the position moves even with
                // the pen up.
                Pointf next = new Pointf(position.X + scale * dx, position.Y + scale * dy);
                if (penDown)
                {
                    EnsureStarted();
                    path.LineTo(next);
                }
                position = next;
            }

            internal void DrawArc(float radius, float start, float sweep)
            {
                // The current position lies on the circle at angle start from its centre, so the
                // centre is one radius back along that angle. delta moves the position to the
                // point at start + sweep, even with the pen up.
                radius *= scale;
                Vectorf toCenter = -radius * new Vectorf((float)Math.Cos(start), (float)Math.Sin(start));
                Pointf center = position + toCenter;
                float end = start + sweep;
                Vectorf delta = toCenter + radius * new Vectorf((float)Math.Cos(end), (float)Math.Sin(end));
                if (penDown)
                {
                    EnsureStarted();
                    // One cubic per quarter turn or part of one: a sweep of π/2 gives 1 segment
                    // and 3π/4 gives 2. Beyond a full turn the count is capped at 4 and the drawn
                    // sweep clamped to one circle, while the end position still uses the full
                    // sweep. Callers in this class never pass a zero sweep.
                    int segments = (int)Math.Ceiling(2.0 * Math.Abs(sweep) / Math.PI);
                    if (segments >= 5)
                    {
                        segments = 4;
                        sweep = sweep < 0f ? -6.2831855f : 6.2831855f;
                    }
                    sweep /= segments;
                    double angle = start;
                    Vectorf from = radius * new Vectorf((float)Math.Cos(angle), (float)Math.Sin(angle));
                    Pointf first = center + from;
                    // A connecting line is added only if the path's last point differs from the
                    // arc start, which avoids a zero-length line right after EnsureStarted.
                    if (path.LastPoint() != first)
                        path.LineTo(first);
                    float cosPlusOne = 1f + (float)Math.Cos(sweep);
                    float sin = (float)Math.Sin(sweep);
                    // This equals 4/3·tan(sweep/4), the arm-length factor for a cubic that
                    // approximates a circular arc; a quarter turn gives about 0.5523. A negative
                    // sweep makes k negative, flipping the arms for clockwise arcs.
                    float k = (float)(4.0 / 3.0 * (Math.Sqrt(2.0 * cosPlusOne) - cosPlusOne) / sin);
                    for (int s = 0; s < segments; s++)
                    {
                        angle += sweep;
                        Vectorf to = radius * new Vectorf((float)Math.Cos(angle), (float)Math.Sin(angle));
                        Pointf p = center + to;
                        // Control points sit on the tangents: c1 leaves along from rotated +90°,
                        // and c2 arrives along to rotated −90°, each scaled by k.
                        Pointf c1 = new Pointf(center.X + from.X - k * from.Y, center.Y + from.Y + k * from.X);
                        Pointf c2 = new Pointf(center.X + to.X + k * to.Y, center.Y + to.Y - k * to.X);
                        path.CubicTo(c1.X, c1.Y, c2.X, c2.Y, p.X, p.Y);
                        from = to;
                    }
                }
                position += delta;
            }

            internal void DrawBulge(float dx, float dy, float bulge)
            {
                if (penDown)
                {
                    if (bulge == 0f)
                    {
                        MoveBy(dx, dy);
                        return;
                    }
                    // bulge is tan(sweep/4), so a bulge of 1 gives a sweep of π.
                    double sweep = 4.0 * Math.Atan(bulge);
                    double length = Math.Sqrt((double)dx * (double)dx + (double)dy * (double)dy);
                    double inverse = 1.0 / length;
                    double ux = dx * inverse;
                    double uy = dy * inverse;
                    // Chord length over 2·sin(sweep/2). It is negative for clockwise bulges, which
                    // puts the centre on the correct side before the radius is made positive.
                    double radius = length / (2.0 * Math.Sin(sweep * 0.5));
                    // The centre is the chord midpoint, offset perpendicular by the radius minus
                    // the sagitta (bulge × half the chord); start is the angle from that centre
                    // back to the pen. Example: dx 2, dy 0, bulge 1 gives sweep π, radius 1, a
                    // centre one unit ahead and a start angle of magnitude π, ending at (2, 0).
                    double cx = dx * 0.5 - (radius - bulge * length * 0.5) * uy;
                    double start = Math.Atan2(-(dy * 0.5 + (radius - bulge * length * 0.5) * ux), -cx);
                    if (radius < 0.0)
                        radius = -radius;
                    // DrawArc applies the scale to the radius, so the arc scales like a straight
                    // move.
                    DrawArc((float)radius, (float)start, (float)sweep);
                    return;
                }
                // With the pen up, the arc becomes a straight scaled jump to its end point.
                position = new Pointf(position.X + scale * dx, position.Y + scale * dy);
            }

            internal void AppendPath(GeneralShape shape, bool connect)
            {
                path.AppendShape(shape, connect);
            }

            private void EnsureStarted()
            {
                if (started)
                    return;
                started = true;
                // Opens a subpath at the current position once per run of drawing.
                path.MoveTo(position);
            }
        }
    }
}
