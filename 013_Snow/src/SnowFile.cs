/*
 * Wraps a byte buffer in FStream and adds polygon and PolyPoint serialization on top of its Int32,
 * Double and Point2d primitives. An instance comes from a file on disk, from a Base64 string, or
 * from a string whose characters each carry one byte offset by 21000. A polygon is written as a
 * count followed by its points, and a polygon list as a count followed by its polygons, so reads
 * must mirror writes in the same order. A zero count reads back as null, not as an empty object.
 */
using System;
using System.Linq;
using Grand;
using System.IO;

namespace Snow
{
    /// <summary>
    /// SNOW文件格式
    /// </summary>
    public class SnowFile : FStream, IWriteObject, IReadObject
    {
        public SnowFile(byte[] bs)
            : base(bs)
        { }
        public SnowFile()
            : base()
        { }
        /// <summary>
        /// 从文件打开snow文件
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static SnowFile OpenFile(string path)
        {
            // The whole file is read at once, and that buffer becomes the stream content.
            byte[] bs = File.ReadAllBytes(path);
            return new SnowFile(bs);
        }
        public static SnowFile StringData(string data)
        {
            // Null or empty input gives null instead of a file; any other input must be valid
            // Base64, or FromBase64String throws a FormatException.
            if (data == null || data == "") return null;
            byte[] bs = Convert.FromBase64String(data);
            return new SnowFile(bs);
        }
        /// <summary>
        /// 解压压缩
        /// </summary>
        /// <param name="dt"></param>
        /// <returns></returns>
        public static SnowFile NewFile(string dt)
        {
            if (dt == null || dt == "") return null;
            // Each character gives one byte, its character code minus 21000, so character code
            // 21065 yields byte 65.
            byte[] Result = new byte[dt.Length];
            for (int i = 0; i < dt.Length; i++)
            {
                Result[i] = (byte)(dt[i] - 21000);
            }
            return new SnowFile(Result);
        }
        /// <summary>
        /// 写入标记范围
        /// </summary>
        /// <param name="ps"></param>
        public void WritePolygon(Polygon ps)
        {
            // The count prefix goes first, and ReadPolygon reads it back to size its array.
            this.WriteInt32(ps.Count);
            for (int i = 0; i < ps.Count; i++)
            {
                Point2d pt = ps[i];
                this.WritePoint2d(pt);
            }
        }

        public void WritePolygonList(PolygonList ps)
        {
            this.WriteInt32(ps.Count);
            for (int i = 0; i < ps.Count; i++)
            {
                this.WritePolygon(ps[i]);
            }
        }
        /// <summary>
        /// 读取标记范围
        /// </summary>
        /// <returns></returns>
        public Polygon ReadPolygon()
        {
            int count = this.ReadInt32();
            // A polygon stored with zero points comes back as null, not as an empty polygon.
            if (count == 0) return null;
            Point2d[] pts = new Point2d[count];
            for (int i = 0; i < count; i++)
            {
                Point2d pt = this.ReadPoint2d();
                pts[i] = pt;
            }
            return new Polygon(pts);
        }

        public PolygonList ReadPolygonList()
        {
            int count = this.ReadInt32();
            // A zero-count list is null; inside a list, polygons that read as null are skipped, so
            // the result can hold fewer polygons than the stored count.
            if (count == 0) return null;
            PolygonList pls = new PolygonList();
            for (int i = 0; i < count; i++)
            {
                Polygon pl = this.ReadPolygon();
                if (pl != null) pls.Add(pl);
            }
            return pls;
        }


        /// <summary>
        /// Three doubles are written in X, Y, C order, and ReadPolyPoint reads them in the same
        /// order, so both methods must change together.
        /// </summary>
        public void WritePolyPoint(PolyPoint pt)
        {
            this.WriteDouble(pt.X);
            this.WriteDouble(pt.Y);
            this.WriteDouble(pt.C);
        }

        public PolyPoint ReadPolyPoint()
        {
            PolyPoint pt = new PolyPoint();
            pt.X = this.ReadDouble();
            pt.Y = this.ReadDouble();
            pt.C = this.ReadDouble();
            return pt;
        }

    }
}
