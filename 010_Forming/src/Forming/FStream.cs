/*
 * FStream is a MemoryStream with paired W/R methods that write and read numbers, strings, colours,
 * points and vertex lists in the byte order BitConverter uses, so data comes back only if it is
 * read in the same order it was written. Save writes the whole buffer to a file, and Open loads a
 * file into a new stream. Grip is a handle point of a Figure: DragTo either previews a move on a
 * clone or applies it to the owner. Grap wraps a GDI+ Graphics and swaps every colour for red
 * while Highlight is positive.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Text;

namespace Forming
{
    /// <summary>
    /// 文件流
    /// </summary>
    public class FStream : MemoryStream
    {
        public void Save(string path)
        {
            // FileMode.Create truncates an existing file, and WriteTo writes the whole buffer
            // whatever the current Position is.
            var filestream = new FileStream(path, FileMode.Create);
            this.WriteTo(filestream);
            filestream.Close();
        }

        public static FStream Open(string path)
        {
            // A missing file gives null rather than an exception.
            if (!File.Exists(path))
                return null;
            var arr = File.ReadAllBytes(path);
            // A MemoryStream built over a byte array has a fixed size, so a stream opened from a
            // file cannot grow past the file's length.
            return new FStream(arr);
        }

        public FStream()
        { }
        public FStream(byte[] bs) : base(bs)
        { }

        #region 写
        public void WByte(byte v) => WriteByte(v);
        /// <summary>
        /// At the end of the stream ReadByte returns -1, which this cast turns into 255.
        /// </summary>
        public byte RByte() => (byte)ReadByte();

        public void WInt16(short v) => Write(BitConverter.GetBytes(v), 0, 2);
        public short RInt16()
        {
            var bs = new byte[2];
            // Read's count is not checked; if fewer than 2 bytes remain, the missing bytes stay
            // zero.
            Read(bs, 0, 2);
            return BitConverter.ToInt16(bs, 0);
        }

        public void WInt32(int v) => Write(BitConverter.GetBytes(v), 0, 4);
        public int RInt32()
        {
            var bs = new byte[4];
            Read(bs, 0, 4);
            return BitConverter.ToInt32(bs, 0);
        }

        public void WUInt32(uint v) => Write(BitConverter.GetBytes(v), 0, 4);
        public uint RUInt32()
        {
            var bs = new byte[4];
            Read(bs, 0, 4);
            return BitConverter.ToUInt32(bs, 0);
        }

        public void WSingle(float v) => Write(BitConverter.GetBytes(v), 0, 4);
        public float RSingle()
        {
            var bs = new byte[4];
            Read(bs, 0, 4);
            return BitConverter.ToSingle(bs, 0);
        }

        public void WPoint(Pointf v)
        {
            WSingle(v.X);
            WSingle(v.Y);
        }
        public Pointf RPoint()
        {
            var x = RSingle();
            var y = RSingle();
            return new Pointf(x, y);
        }

        /// <summary>
        /// A string is a 32-bit header followed by its bytes shifted by one nibble. For bytes
        /// {0x41,0x42} the header is 0x01000002: the low 24 bits hold the length and the top byte
        /// holds 0x41's low nibble. The body written is {0x24,0x04}.
        /// </summary>
        public void WString(string t)
        {
            if (t == null || t.Length == 0)
            {
                WInt32(0);
                return;
            }
            var bs = Encoding.Default.GetBytes(t);
            // Lengths of 2^24 bytes or more lose their high bits here, which makes the header
            // disagree with the bytes written.
            var len = bs.Length & 0x00FFFFFF;
            var v = bs[0] & 0x0f;
            len |= v << 24;
            WInt32(len);

            // Each byte keeps its own high nibble in its low half and takes the next byte's low
            // nibble into its high half.
            bs[0] >>= 4;
            for (int i = 0; i < bs.Length - 1; i++)
            {
                bs[i] |= (byte)((bs[i + 1] & 0x0f) << 4);
                bs[i + 1] >>= 4;
            }
            Write(bs, 0, bs.Length);
        }

        /// <summary>
        /// Null and empty strings both come back as "". Encoding.Default must match the encoding
        /// used when the data was written.
        /// </summary>
        public string RString()
        {
            var len = RInt32();
            if (len == 0)
                return "";

            var h = len >> 24;
            len &= 0x00FFFFFF;
            if (len > Length - Position)
                throw new InvalidDataException();
            var bs = new byte[len];
            Read(bs, 0, len);

            // The loop runs backwards so that bs[i-1] still holds its stored value when bs[i] is
            // rebuilt from it. Tracing {0x24,0x04} with h=1 gives 0x42 and then 0x41.
            for (int i = len - 1; i > 0; i--)
            {
                bs[i] = (byte)((bs[i] << 4) | (bs[i - 1] >> 4));
            }
            bs[0] = (byte)((bs[0] << 4) | h);

            return Encoding.Default.GetString(bs, 0, len);
        }

        public void WColor(Color c) => WInt32(c.ToArgb());
        public Color RColor() => Color.FromArgb(RInt32());

        /// <summary>
        /// A vertex is 12 bytes: X, Y and bulge, each as a single. RVertexFs divides the remaining
        /// length by 12 to bound the count.
        /// </summary>
        public void WVertexF(VertexF pt)
        {
            WPoint(pt.Point);
            WSingle(pt.Bulge);
        }
        public VertexF RVertexF()
        {
            var pt = RPoint();
            var bg = RSingle();
            return new VertexF(pt, bg);
        }

        /// <summary>
        /// Null and empty lists both write a count of 0, and RVertexFs reads a count of 0 back as
        /// null rather than an empty array.
        /// </summary>
        public void WVertexFs(IList<VertexF> pt)
        {
            if (pt == null || pt.Count == 0)
            {
                WInt32(0);
                return;
            }
            WInt32(pt.Count);
            for (int i = 0; i < pt.Count; i++)
                WVertexF(pt[i]);
        }
        public VertexF[] RVertexFs()
        {
            int len = RInt32();
            if (len == 0)
                return null;
            // This rejects a negative count or one larger than the remaining bytes could hold,
            // before the array is allocated.
            if (len < 0 || len > (Length - Position) / 12)
                throw new InvalidDataException();

            var pt = new VertexF[len];
            for (int i = 0; i < len; i++)
                pt[i] = RVertexF();
            return pt;
        }
        #endregion
    }

    public class Grip
    {
        public readonly Pointf Point;
        public readonly object Data;

        internal Figure Owner;
        internal Figure DragCopy;

        internal bool IsHidden;
        internal MatrixF SavedMatrix;

        public Grip(Pointf pf, object dt, bool hide = false)
        {
            Point = pf;
            Data = dt;
            IsHidden = hide;
        }

        /// <summary>
        /// With direct set, the history is recorded before InvokeMoveGrip changes Owner, and only
        /// when the offset is non-zero. Without it, a zero offset clears DragCopy and any other
        /// offset moves this grip on a fresh clone, leaving Owner unchanged. Hidden grips set bit 0
        /// of Owner.flags during a preview and toggle it otherwise.
        /// </summary>
        internal void DragTo(Forming form, bool direct, Pointf mousePoint)//移动夹点
        {
            var offset = mousePoint - Point;
            if (direct)
            {
                if (offset.X != 0 || offset.Y != 0)
                {
                    form.History.RecordFigures(SavedMatrix, new Figure[] { Owner });
                    Owner.InvokeMoveGrip(this, offset);
                }
                if (IsHidden)
                    Owner.flags ^= 1;
            }
            else if (offset.X == 0 && offset.Y == 0)
            {
                DragCopy = null;

                if (IsHidden)
                    Owner.flags ^= 1;
            }
            else
            {
                if (IsHidden)
                    Owner.flags |= 1;
                DragCopy = Owner.Clone();
                DragCopy.InvokeMoveGrip(this, offset);
            }
        }

        public virtual void WorldDraw(Grap g)
        {
            // The square runs from -5 to 6 on each axis, so it is 11 pixels wide around the
            // Graphics origin. It is filled first and then outlined.
            int r = 5;
            var pts = new Point[]{
                new Point(-r,-r),
                new Point(r+1,-r),
                new Point(r+1,r+1),
                new Point(-r,r+1)};

            g.FillPolygon(Color.FromArgb(0, 127, 255), pts);
            g.DrawPolygon(Color.FromArgb(91, 91, 91), 1, pts);
        }
    }

    /// <summary>
    /// Highlight 0 keeps the colours a caller passes, 1 draws in light red, and any value above 1
    /// draws in pure red.
    /// </summary>
    public class Grap
    {
        Graphics graphics;
        internal int Highlight;

        internal Grap(Graphics g)
        {
            graphics = g;
        }

        private void ApplyHighlight(ref Color c)
        {
            if (Highlight > 0)
            {
                c = Highlight == 1 ? Color.FromArgb(255, 127, 127) : Color.Red;
            }
        }

        public void DrawPolygon(Color c, int w, Point[] points)
        {
            ApplyHighlight(ref c);
            // Each call creates and disposes its own pen or brush, so no GDI object outlives the
            // call.
            using (Pen pen = new Pen(c, w))
            {
                graphics.DrawPolygon(pen, points);
            }
        }

        public void FillPolygon(Color c, Point[] points)
        {
            ApplyHighlight(ref c);
            using (SolidBrush brush = new SolidBrush(c))
            {
                graphics.FillPolygon(brush, points);
            }
        }

        public void DrawLine(Color c, int w, Point sp, Point ep)
        {
            ApplyHighlight(ref c);
            using (Pen pen = new Pen(c, w))
            {
                graphics.DrawLine(pen, sp, ep);
            }
        }

        public void DrawLines(Color c, int w, Point[] points)
        {
            ApplyHighlight(ref c);
            using (Pen pen = new Pen(c, w))
            {
                graphics.DrawLines(pen, points);
            }
        }

        public void FillCircle(Color c, Point pt, int r)
        {
            ApplyHighlight(ref c);
            using (SolidBrush brush = new SolidBrush(c))
            {
                // The bounding box is 2r square, centred on pt.
                graphics.FillEllipse(brush, new Rectangle(pt.X - r, pt.Y - r,
                    r * 2, r * 2));
            }
        }

    }
}
