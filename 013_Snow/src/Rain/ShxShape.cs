using System;
using System.Collections.Generic;
using System.Drawing;
using Grand;

namespace Rain
{
    /// <summary>
    /// One glyph of a shape font: its code, character, name and shape bytes. The bytes are played
    /// as pen commands (opcodes 0-14, or length/direction vector bytes) into an IShape, in font
    /// units; the targets scale them by H / the font's Above and by the X scale.
    /// </summary>
    internal class ShxShape
    {
        readonly ShxFile shxFile;
        internal readonly ushort Code;
        readonly string name;
        readonly byte[] data;
        internal readonly char CharIndex;

        /// <summary>Directions of the vector bytes' low nibble, counterclockwise from +X.</summary>
        static readonly double[,] directions =
        {
            { 1, 0 }, { 1, 0.5 }, { 1, 1 }, { 0.5, 1 }, { 0, 1 }, { -0.5, 1 }, { -1, 1 }, { -1, 0.5 },
            { -1, 0 }, { -1, -0.5 }, { -1, -1 }, { -0.5, -1 }, { 0, -1 }, { 0.5, -1 }, { 1, -1 }, { 1, -0.5 },
        };

        internal ShxShape(ShxFile file, ushort code, char ch, string name, byte[] data)
        {
            shxFile = file;
            Code = code;
            CharIndex = ch;
            this.name = name;
            this.data = data ?? new byte[0];
        }

        double Unit(double H)
        {
            return H / (shxFile.Above == 0 ? 1 : shxFile.Above);
        }

        /// <summary>The advance of the glyph at height H: the furthest X the pen reaches.</summary>
        internal double GetWidth(double H, double Xscale)
        {
            var w = new WidthShape();
            Plot(w);
            return w.Width * Unit(H) * Xscale;
        }

        internal void GLDraw(Point2d origin, double H, double Xscale)
        {
            Plot(new GLShape(origin, Unit(H), Xscale));
        }

        internal void GDIDraw(Graphics g, Pen pen, Matrax3d m, Point2d origin, double H, double Xscale)
        {
            Plot(new GDIShape(g, pen, m, origin, Unit(H), Xscale));
        }

        internal void PickDraw(IWalkShape g, Point2d origin, double H, double Xscale, ref int segCount)
        {
            var s = new PickShape(g, origin, Unit(H), Xscale);
            Plot(s);
            segCount += s.JS;
        }

        internal void PickDraw(IWalkShape g, Point2d origin, double H, double Xscale)
        {
            int n = 0;
            PickDraw(g, origin, H, Xscale, ref n);
        }

        void Plot(IShape target)
        {
            var p = new Plotter { Target = target };
            Play(p, 0);
            // Lifting the pen at the end closes an open stroke and reports the advance.
            target.MovePen(p.Pos);
        }

        void Play(Plotter p, int depth)
        {
            int i = 0;
            while (i < data.Length)
            {
                byte c = data[i];
                bool run = !p.Skip;
                p.Skip = false;
                switch (c)
                {
                    case 0: return;
                    case 1: if (run) p.SetPen(true); i++; break;
                    case 2: if (run) p.SetPen(false); i++; break;
                    case 3: if (run) p.Scale /= data[i + 1]; i += 2; break;
                    case 4: if (run) p.Scale *= data[i + 1]; i += 2; break;
                    case 5: if (run) p.Stack.Push(p.Pos); i++; break;
                    case 6:
                        if (run && p.Stack.Count > 0) { p.Pos = p.Stack.Pop(); p.Started = false; }
                        i++;
                        break;
                    case 7:
                        {
                            // A one-byte code, or in big and Unicode fonts a 0 then a two-byte code
                            // (big fonts add origin and size bytes, read past here).
                            ushort sub;
                            int len;
                            if (shxFile.Format == ShxFormat.shxUnicode1_0) { sub = (ushort)(data[i + 1] << 8 | data[i + 2]); len = 3; }
                            else if (data[i + 1] != 0) { sub = data[i + 1]; len = 2; }
                            else { sub = (ushort)(data[i + 2] << 8 | data[i + 3]); len = shxFile.Format == ShxFormat.shxBigFont1_0 ? 8 : 4; }
                            var s = shxFile.GetShapeByCode(sub);
                            if (run && s != null && s != this && depth < 8)
                                s.Play(p, depth + 1);
                            i += len;
                            break;
                        }
                    case 8:
                        if (run) p.Move((sbyte)data[i + 1], (sbyte)data[i + 2]);
                        i += 3;
                        break;
                    case 9:
                        for (i++; data[i] != 0 || data[i + 1] != 0; i += 2)
                            if (run) p.Move((sbyte)data[i], (sbyte)data[i + 1]);
                        i += 2;
                        break;
                    case 10:
                        if (run)
                        {
                            sbyte b = (sbyte)data[i + 2];
                            int n = b & 7;
                            double sweep = (n == 0 ? 8 : n) * Math.PI / 4;
                            p.Arc(data[i + 1], (b >> 4 & 7) * Math.PI / 4, b < 0 ? -sweep : sweep);
                        }
                        i += 3;
                        break;
                    case 11:
                        if (run)
                        {
                            // Start and end offsets in 1/256 of an octant, a 16-bit radius, then
                            // the octant byte as in opcode 10.
                            double oct = Math.PI / 4, so = data[i + 1] * oct / 256, eo = data[i + 2] * oct / 256;
                            int r = data[i + 3] << 8 | data[i + 4];
                            sbyte b = (sbyte)data[i + 5];
                            int n = b & 7, start = b >> 4 & 7;
                            double sweep = (n == 0 ? 8 : n) * oct - so;
                            if (eo != 0) sweep += eo - oct;
                            if (b < 0) sweep = -sweep;
                            p.Arc(r, start * oct + (b < 0 ? -so : so), sweep);
                        }
                        i += 6;
                        break;
                    case 12:
                        if (run) p.Bulge((sbyte)data[i + 1], (sbyte)data[i + 2], (sbyte)data[i + 3] / 127.0);
                        i += 4;
                        break;
                    case 13:
                        for (i++; data[i] != 0 || data[i + 1] != 0; i += 3)
                            if (run) p.Bulge((sbyte)data[i], (sbyte)data[i + 1], (sbyte)data[i + 2] / 127.0);
                        i += 2;
                        break;
                    case 14:
                        // The next command belongs to vertical text only: skip it.
                        if (run) p.Skip = true;
                        i++;
                        break;
                    case 15:
                        i++;
                        break;
                    default:
                        if (run) p.Move((c >> 4) * directions[c & 15, 0], (c >> 4) * directions[c & 15, 1]);
                        i++;
                        break;
                }
            }
        }

        class Plotter
        {
            internal IShape Target;
            internal Point2d Pos;
            internal bool Pen = true, Started, Skip;
            internal double Scale = 1;
            internal Stack<Point2d> Stack = new Stack<Point2d>();

            internal void SetPen(bool down)
            {
                Pen = down;
                Started = false;
            }

            void To(Point2d next)
            {
                if (Pen)
                {
                    if (!Started) Target.MoveTo(Pos);
                    Started = true;
                    Target.LineTo(next);
                }
                else
                    Target.MovePen(next);
                Pos = next;
            }

            internal void Move(double dx, double dy)
            {
                To(new Point2d(Pos.X + dx * Scale, Pos.Y + dy * Scale));
            }

            /// <summary>An arc of radius r whose start point is the pen, at angle start from its
            /// centre, turning sweep radians (negative is clockwise), in steps of at most 15°.</summary>
            internal void Arc(double r, double start, double sweep)
            {
                r *= Scale;
                double cx = Pos.X - r * Math.Cos(start), cy = Pos.Y - r * Math.Sin(start);
                int n = Math.Max(1, (int)Math.Ceiling(Math.Abs(sweep) / (Math.PI / 12)));
                for (int k = 1; k <= n; k++)
                {
                    double a = start + sweep * k / n;
                    To(new Point2d(cx + r * Math.Cos(a), cy + r * Math.Sin(a)));
                }
            }

            /// <summary>An arc to the point (dx, dy) away whose bulge is the tangent of a quarter
            /// of its sweep; 0 is a straight move.</summary>
            internal void Bulge(double dx, double dy, double bulge)
            {
                if (bulge == 0 || !Pen)
                {
                    Move(dx, dy);
                    return;
                }
                dx *= Scale;
                dy *= Scale;
                double len = Math.Sqrt(dx * dx + dy * dy);
                double d = len * (1 - bulge * bulge) / (4 * bulge);
                double cx = Pos.X + dx / 2 - dy / len * d, cy = Pos.Y + dy / 2 + dx / len * d;
                double r = Math.Sqrt((Pos.X - cx) * (Pos.X - cx) + (Pos.Y - cy) * (Pos.Y - cy));
                double scale = Scale;
                Scale = 1;
                Arc(r, Math.Atan2(Pos.Y - cy, Pos.X - cx), 4 * Math.Atan(bulge));
                Scale = scale;
            }
        }
    }
}
