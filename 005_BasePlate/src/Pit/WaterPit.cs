/*
 * Describes a pit with a rectangular bottom XSize by YSize at depth Height, widened on each side
 * by an offset. Its top outline at z = 0 is widened further by a slope length per side. Everything
 * is turned by Angle about Z and placed at Point. PitSize holds these values, writes and reads
 * them in a fixed binary order, and computes the eight corner points of the pit or of an outline
 * set inward by a given thickness. WaterPit is an Entity that keeps one PitSize, draws both
 * outlines as wireframes, saves it after its base data and opens a 3D view on double-click.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Grand;
using Snow;

namespace BasePlate.Pit
{
    /// <summary>
    /// Fields are ushort, so sizes, offsets and slope lengths must fit in 0..65535. The constructor
    /// casts int arguments without checks and gives all four sides the same offset and slope
    /// length.
    /// </summary>
    struct PitSize : IFileObject
    {
        public ushort XSize;
        public ushort YSize;
        public ushort Height;
        public ushort LOff, ROff, BOff, TOff;//向下偏移
        public ushort LLen, RLen, BLen, TLen;//斜坡向下方向
        public float Angle;
        public Point2d Point;
        public PitSize(Point2d pt, int xw, int yw, int h, int off, int w)
        {
            this.XSize = (ushort)xw;
            this.YSize = (ushort)yw;
            this.Height = (ushort)h;
            this.LOff = this.ROff = this.BOff = this.TOff = (ushort)off;
            this.LLen = this.RLen = this.BLen = this.TLen = (ushort)w;
            this.Angle = 0;
            this.Point = pt;
        }
        /// <summary>
        /// Writes eleven UInt16 values, a float and two doubles in fixed order. Read must consume
        /// them in the same order, and changing either order breaks existing files.
        /// </summary>
        public void Write(IWriteObject f)
        {
            f.WriteUInt16(XSize);
            f.WriteUInt16(YSize);
            f.WriteUInt16(Height);
            f.WriteUInt16(LOff);
            f.WriteUInt16(ROff);
            f.WriteUInt16(BOff);
            f.WriteUInt16(TOff);
            f.WriteUInt16(LLen);
            f.WriteUInt16(RLen);
            f.WriteUInt16(BLen);
            f.WriteUInt16(TLen);
            f.WriteFloat(Angle);
            f.WriteDouble(Point.X);
            f.WriteDouble(Point.Y);
        }
        public void Read(IReadObject f)
        {
            this.XSize = f.ReadUInt16();
            this.YSize = f.ReadUInt16();
            this.Height = f.ReadUInt16();
            this.LOff = f.ReadUInt16();
            this.ROff = f.ReadUInt16();
            this.BOff = f.ReadUInt16();
            this.TOff = f.ReadUInt16();
            this.LLen = f.ReadUInt16();
            this.RLen = f.ReadUInt16();
            this.BLen = f.ReadUInt16();
            this.TLen = f.ReadUInt16();
            this.Angle = f.ReadFloat();
            this.Point.X = f.ReadDouble();
            this.Point.Y = f.ReadDouble();
        }
        /// <summary>
        /// Indices 0–3 are the bottom corners at z = −Height and 4–7 the matching top corners at z
        /// = 0. Both sets run (−x,−y), (+x,−y), (+x,+y), (−x,+y). Rotation is applied before the
        /// shift to Point, so the pit turns about its own centre. For the default pit, corner 0
        /// starts at (−1000,−1000,−1000) and corner 4 at (−1500,−1500,0).
        /// </summary>
        internal Point3d[] GetPoints()
        {
            var m = Matrax3d.CreateRotate(Vector3d.ZAxis, Angle);
            double l2 = XSize / 2d;
            double w2 = YSize / 2d;
            Point3d[] Z0 = {
                m * new Point3d(-l2 - LOff, -w2 - BOff, -Height),
                m * new Point3d( l2 + ROff, -w2 - BOff, -Height),
                m * new Point3d( l2 + ROff,  w2 + TOff, -Height),
                m * new Point3d(-l2 - LOff,  w2 + TOff, -Height),

                m * new Point3d(-l2 - LOff - LLen, -w2 - BOff - BLen, 0),
                m * new Point3d( l2 + ROff + RLen, -w2 - BOff - BLen, 0),
                m * new Point3d( l2 + ROff + RLen,  w2 + TOff + TLen, 0),
                m * new Point3d(-l2 - LOff - LLen,  w2 + TOff + TLen, 0),
            };
            Vector3d d = new Vector3d(Point.X, Point.Y,0);
            for (int i = 0; i < 8; i++)
            {
                Z0[i] += d;
            }
            return Z0;
        }
        /// <summary>
        /// Returns the same eight corners moved inward by bf, with the bottom raised by bf. Each
        /// side uses the angle atan2(Height, its slope length): BLen for −y, RLen for +x, TLen for
        /// +y, LLen for −x. Bottom corners move in by bf/tan((π−angle)/2) and top corners by
        /// bf/sin(angle). With Height 1000, slope 500 and bf 50, the angle is about 1.107 rad, the
        /// bottom inset about 30.9 and the top inset about 55.9.
        /// </summary>
        internal Point3d[] GetPoints(double bf)
        {
            double hL = Math.Atan2(Height, BLen);
            double hR = Math.Atan2(Height, RLen);
            double hT = Math.Atan2(Height, TLen);
            double hB = Math.Atan2(Height, LLen);

            double x1 = bf / Math.Tan((Math.PI - hL) / 2);
            double x2 = bf / Math.Tan((Math.PI - hR) / 2);
            double x3 = bf / Math.Tan((Math.PI - hT) / 2);
            double x4 = bf / Math.Tan((Math.PI - hB) / 2);

            double y1 = bf / Math.Sin(hL);
            double y2 = bf / Math.Sin(hR);
            double y3 = bf / Math.Sin(hT);
            double y4 = bf / Math.Sin(hB);

            var m = Matrax3d.CreateRotate(Vector3d.ZAxis, Angle);
            double l2 = XSize / 2d;
            double w2 = YSize / 2d;
            double h2 = -Height;
            Point3d[] Z0 = {
                m * new Point3d(-l2 - LOff + x4, -w2 - BOff + x1, h2+bf),
                m * new Point3d( l2 + ROff - x2, -w2 - BOff + x1, h2+bf),
                m * new Point3d( l2 + ROff - x2,  w2 + TOff - x3, h2+bf),
                m * new Point3d(-l2 - LOff + x4,  w2 + TOff - x3, h2+bf),

                m * new Point3d(-l2 - LOff - LLen+y4, -w2 - BOff - BLen +y1, 0),
                m * new Point3d( l2 + ROff + RLen-y2, -w2 - BOff - BLen +y1, 0),
                m * new Point3d( l2 + ROff + RLen - y2,  w2 + TOff + TLen - y3, 0),
                m * new Point3d(-l2 - LOff - LLen +y4 ,  w2 + TOff + TLen - y3, 0),
            };
            Vector3d d = new Vector3d(Point.X, Point.Y, 0);
            for (int i = 0; i < 8; i++)
            {
                Z0[i] += d;
            }
            return Z0;
        }
    }

    class WaterPit : Entity
    {
        internal PitSize PitSize;
        public WaterPit()
        { 
            // The default pit sits at the origin: a 1000 × 1000 bottom, 1000 deep, with offset 500
            // and slope length 500 on every side.
            PitSize = new PitSize(default(Point2d), 1000, 1000, 1000, 500,500);
        }

        /// <summary>
        /// Draws the outer shape as a bottom loop, a top loop and four slope edges, then the same
        /// wireframe in red for the outline set 50 inward.
        /// </summary>
        public override void Draw(Geometry g)
        {
            var fs = PitSize.GetPoints();
            g.DrawLine(fs[0], fs[1]);
            g.DrawLine(fs[1], fs[2]);
            g.DrawLine(fs[2], fs[3]);
            g.DrawLine(fs[3], fs[0]);

            g.DrawLine(fs[4], fs[5]);
            g.DrawLine(fs[5], fs[6]);
            g.DrawLine(fs[6], fs[7]);
            g.DrawLine(fs[7], fs[4]);
            // These coordinates are fixed and do not follow PitSize or Point; they are filled at
            // the end of Draw, after the colour change.
            Grand.Point3d[] Q0 = {
                new Point3d(0, 0, 0),
                new Point3d(-500, 0, +100),
                new Point3d(-500,-200, 0),
                new Point3d(-200,-200, 0),
                new Point3d(-200,-500, 0),
                new Point3d( 0 , -500,-100)};
            g.DrawLine(fs[0], fs[4]);
            g.DrawLine(fs[1], fs[5]);
            g.DrawLine(fs[2], fs[6]);
            g.DrawLine(fs[3], fs[7]);

            g.SetColor(255, 0, 0);
            var fss = PitSize.GetPoints(50);

            g.DrawLine(fss[0], fss[1]);
            g.DrawLine(fss[1], fss[2]);
            g.DrawLine(fss[2], fss[3]);
            g.DrawLine(fss[3], fss[0]);

            g.DrawLine(fss[4], fss[5]);
            g.DrawLine(fss[5], fss[6]);
            g.DrawLine(fss[6], fss[7]);
            g.DrawLine(fss[7], fss[4]);

            g.DrawLine(fss[0], fss[4]);
            g.DrawLine(fss[1], fss[5]);
            g.DrawLine(fss[2], fss[6]);
            g.DrawLine(fss[3], fss[7]);

            g.FillPolyline(Q0);
        }
        public override bool DoubleClickEdit()
        {
            // Opens a modal Show3DForm holding this entity and returns true once the dialog
            // closes.
            var f = new Show3DForm();
            var b1 = new AcSolid(500, 500, 1000);
            var b2 = new AcSolid(500, 500, 1000);

            var m = Grand.Matrax3d.CreateTranslated(new Vector3d(250, 250, 500));
            b2.Transform(m);
            AcSolid.Union(b1, b2);
            f.AddEntity(this);
            f.ShowDialog();
            return true;
        }

        public override void WriteFiele(SnowFile f)
        {
            // Writes the base data first, then PitSize; ReadFiele reads them back in the same
            // order.
            base.WriteFiele(f);
            PitSize.Write(f);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            PitSize.Read(f);
        }
    }
}
