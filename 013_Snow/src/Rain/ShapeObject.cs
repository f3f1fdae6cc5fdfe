/*
 * Turns glyph outline calls (MoveTo, LineTo, CubicTo, MovePen) into different outputs through
 * several IShape implementations: GLShape draws OpenGL line strips, GDIShape draws GDI+ lines
 * through a matrix, PickShape forwards points to an IWalkShape, and WidthShape tracks extents. The
 * drawing shapes map a glyph point p to (V.X + p.X*Xscale, V.Y + p.Y*Zoom), where V is the origin
 * and Xscale is the x factor multiplied by Zoom. UnifontFormat reads a binary font into an
 * ShxFile: a header with description and metric bytes, followed by glyph records, each added as an
 * ShxShape.
 */
using System;
using System.IO;
using System.Text;
using Grand;
using Drawing = System.Drawing;
using GL = Snow.GL;

namespace Rain
{
    /// <summary>
    /// Within this class only MoveTo and MovePen call glEnd, so the last strip stays open until
    /// MovePen is called; isBegin records whether a glBegin is pending.
    /// </summary>
    internal class GLShape:IShape
    {
        Grand.Point2d Point;
        Vector2d V;
        internal bool isBegin;
        double Zoom = 1;
        double Xscale = 1;
        internal GLShape(Point2d pt ,double z,double x)
        {
            Zoom = z;
            V = new Vector2d(pt.X, pt.Y);
            // For example, x=0.8 and z=10 give Xscale 8, so point (2,3) with origin (100,50) lands
            // at (116,80).
            Xscale =x* z;
        }
        internal override Point2d CurrentPoint
        {
            get { return Point; }
        }

        internal override void MoveTo(Point2d pt)
        {
            this.Point = pt;
            if (isBegin)
            {
                GL.glEnd();
                isBegin = false;
            }
            // glBegin blocks cannot nest, so each MoveTo closes any open strip first and then
            // starts a new one at the mapped point.
            GL.glBegin(GL.GL_LINE_STRIP);
            isBegin = true;
            GL.glVertex2d(V.X + pt.X * Xscale, V.Y + pt.Y * Zoom);
        }

        internal override void LineTo(Point2d pt)
        {
            this.Point = pt;
            GL.glVertex2d(V.X + pt.X * Xscale, V.Y + pt.Y * Zoom);
        }

        internal override void CubicTo(Point2d p1, Point2d p2, Point2d p3)
        {
            // The curve becomes straight segments through its two control points and end point.
            LineTo(p1);
            LineTo(p2);
            LineTo(p3);
           
        }

        internal override void Append(IShape gpath, bool connect)
        {
        }
        internal override void MovePen(Point2d pt)
        {
            if (isBegin)
            {
                GL.glEnd();
                isBegin = false;
            }

        }
    }



    internal class WidthShape : IShape
    {
        Grand.Point2d Point;
        float X;
        internal override Point2d CurrentPoint
        {
            get { return Point; }
        }
        internal float Width
        {
            get { return X; }
        }
        /// <summary>
        /// y1 starts at MaxValue and y2 at MinValue, so the first Add sets both bounds.
        /// </summary>
        float y1 = float.MaxValue;
        float y2 = float.MinValue;
        internal float Height
        {
            get
            {
                // This covers both the no-point case and the case where every point shares one y
                // value.
                if (y1 >= y2) return 0;
                return y2-y1;
            }
        }
        void Add(Point2d pt)
        {
            this.Point = pt;
            // X starts at 0, so Width is the largest x but never below 0; x values -2 and 5 give
            // 5, and only negative x values give 0.
            X = (float)Math.Max(pt.X, X);
            y1 = (float)Math.Min(pt.Y, y1);
            y2 = (float)Math.Max(pt.Y, y2);
        }

        internal override void MoveTo(Point2d pt)
        {
            Add(pt);
        }

        internal override void LineTo(Point2d pt)
        {
            Add(pt);
        }

        /// <summary>
        /// CubicTo is empty here, so curve points never affect Width or Height.
        /// </summary>
        internal override void CubicTo(Point2d p1, Point2d p2, Point2d p3)
        {
        }

        internal override void Append(IShape gpath, bool connect)
        {
        }
        internal override void MovePen(Point2d pt)
        {
            Add(pt);
        }
    }

 /// <summary>
 /// 图形
 /// </summary>
    internal class GDIShape:IShape
    {
        Drawing.Graphics mGraphics;
        Drawing.Pen mPen;
        Drawing.PointF mPt;
        Matrax3d mMatrax;
        Grand.Point2d Point;
        Vector2d V;
        double Zoom = 1;
        double Xscale = 1;
        internal GDIShape(Drawing.Graphics g, Drawing.Pen pen,Matrax3d m, Point2d pt, double z,double x)
        {
            mGraphics = g;
            mPen = pen;
            mMatrax = m;
            Zoom = z;
            V = new Vector2d(pt.X, pt.Y);
            Xscale =x* z;
        }
        internal override Point2d CurrentPoint
        {
            get { return Point; }
        }

        /// <summary>
        /// MoveTo only records the pen position; drawing happens in LineTo.
        /// </summary>
        internal override void MoveTo(Point2d pt)
        {
            this.Point = pt;
            
        }

        internal override void LineTo(Point2d pt)
        {
            // The segment runs from the old Point to pt: both ends are mapped by origin and scale
            // and then by mMatrax. Point is updated last so that the start still uses the previous
            // position.
            Point2d p1 = new Point2d(V.X + pt.X * Xscale, V.Y + pt.Y * Zoom);
            Point2d xy1 = mMatrax * new Point2d(V.X + this.Point.X * Xscale, V.Y + this.Point.Y * Zoom);
            Point2d xy2 = mMatrax * p1;
            mGraphics.DrawLine(mPen, (float)xy1.X, (float)xy1.Y, (float)xy2.X, (float)xy2.Y);
            this.Point = pt;
        }

        internal override void CubicTo(Point2d p1, Point2d p2, Point2d p3)
        {
            LineTo(p1);
            LineTo(p2);
            LineTo(p3);
        }
    }


    internal class PickShape : IShape
    {
        Grand.Point2d Point;
        Vector2d V;
        IWalkShape Geometry;
        internal int JS;
        double Zoom = 1;
        double Xscale = 1;
        internal PickShape(IWalkShape g, Grand.Point2d pt, double z, double x)
        {
            Geometry = g;
            V = new Vector2d(pt.X, pt.Y);
            Zoom = z;
            Xscale = x* z;
        }
        internal override Point2d CurrentPoint
        {
            get { return Point; }
        }

        internal override void MoveTo(Point2d pt)
        {
            this.Point = pt;
            Geometry.MoveTo(new Grand.Point2d(V.X + pt.X * Xscale, V.Y + pt.Y * Zoom));
        }

        internal override void LineTo(Point2d pt)
        {
            this.Point = pt;
            // JS counts LineTo calls, including three for each CubicTo.
            JS++;
            Geometry.LineTo(new Grand.Point2d(V.X + pt.X * Xscale, V.Y + pt.Y * Zoom));
        }

        internal override void CubicTo(Point2d p1, Point2d p2, Point2d p3)
        {
            LineTo(p1);
            LineTo(p2);
            LineTo(p3);
        }

        internal override void Append(IShape gpath, bool connect)
        {
        }
        internal override void MovePen(Point2d pt)
        {

        }
    }

     /// <summary>
    ///读取UNIFONT字体库文件的格式
    /// </summary>
internal class UnifontFormat : ShapesFormat
{
    internal UnifontFormat(BinaryReader r, Encoding encoding, ShxFile shxfile)
        : base(r, encoding, shxfile) { }

   internal override void Read()
   {
       // The header holds the glyph count, an unused ushort, and the title length, which covers
       // the description string plus the metric bytes.
       ushort glpyhs_count = binaryReader.ReadUInt16();
       ushort glpyht_code = 0;
       ushort vb = binaryReader.ReadUInt16();
       ushort title_length = binaryReader.ReadUInt16();
       long start = binaryReader.BaseStream.Position;
       string vstr = ReadNullTerminatedString();
       long start1 = binaryReader.BaseStream.Position;
       shxFile.SetDescription(vstr);
       // Whatever the title length leaves after the description string is read; its first five
       // bytes set above, below, mode, encoding and type.
       byte[] bs = binaryReader.ReadBytes(title_length - (int)(start1 - start));
       shxFile.SetAbove(bs[0]);
       shxFile.SetBelow(bs[1]);
       shxFile.SetMode(bs[2]);
       shxFile.SetEncoding(bs[3]);
       shxFile.SetType(bs[4]);
       // Starting at 1 reads glyphs_count − 1 records.
       for (int i = 1; i < glpyhs_count; i++)
       {
           glpyht_code = binaryReader.ReadUInt16();
           ushort u = binaryReader.ReadUInt16();
           long start2 = binaryReader.BaseStream.Position;
           string v = ReadNullTerminatedString();
           long start22 = binaryReader.BaseStream.Position - start2;
           // Each record gives a code, a byte length u, and a name; u minus the bytes the name
           // consumed is the shape data, so u=20 with a 6-byte name leaves 14.
           bs = binaryReader.ReadBytes(u - (int)start22);
           // The glyph code is converted straight to a char.
           shxFile.AddShape(new ShxShape(shxFile, glpyht_code, Convert.ToChar(glpyht_code), v, bs));
       }
   }
}
}
