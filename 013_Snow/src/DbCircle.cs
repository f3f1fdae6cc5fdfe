/*
 * Circle entity kept as a 3D centre and a radius, with grips at the centre and the four quadrant
 * points. A quadrant grip drag changes only the radius, and a transform takes the radius from a
 * transformed X-axis vector. Serialisation writes an Int16 0 marker, the centre and the radius.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using Grand;


namespace Snow
{
    [Obsolete("改用 AcCircle2D")]
    public class DbCircle : Entity
    {
        public Point3d Circle;
        /// <summary>
        /// Backing store for Radius; the constructor and every other method go through the
        /// property.
        /// </summary>
        public double radius;

        public DbCircle(Point3d pt, double r)
        {
            Circle = pt;
            Radius = r;
        }
        public DbCircle()
        {
        }
        public override void Draw(Geometry e)
        {
            e.DrawCircle(Circle, Radius);
        }
        public override void GetGripPoints(List<Grip> grips)
        {
            // Data 0 is the centre and 1 to 4 are the left, right, bottom and top quadrant points,
            // in the order MoveGripPoints rebuilds them.
            grips.Add(new Grip(this, Circle, 0));
            var p = new Point3d(Circle.X - Radius, Circle.Y, Circle.Z);
            grips.Add(new Grip(this, p, 1));
            p = new Point3d(Circle.X + Radius, Circle.Y, Circle.Z);
            grips.Add(new Grip(this, p, 2));
            p = new Point3d(Circle.X, Circle.Y - Radius, Circle.Z);
            grips.Add(new Grip(this, p, 3));
            p = new Point3d(Circle.X, Circle.Y + Radius, Circle.Z);
            grips.Add(new Grip(this, p, 4));
        }

        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            int i = (int)g.Data;
            if (i == 0)
            {
                var center = Circle + offset;
                Circle = center;
            }
            else
            {
                // The dragged quadrant point is rebuilt from the centre, moved by the offset, and
                // its distance to the centre becomes the new radius.
                Point3d p = new Point3d(Circle.X, Circle.Y, Circle.Z);
                if (i == 1) p.X -= Radius;
                if (i == 2) p.X += Radius;
                if (i == 3) p.Y -= Radius;
                if (i == 4) p.Y += Radius;
                p += offset;
                // Any drag direction counts: with centre (0,0) and radius 5, moving grip 2 from
                // (5,0) by (3,4) gives (8,4) and a radius of about 8.94.
                var r = (p - Circle).Length();
                Radius = r;
            }
        }
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            // Layout after the base data is an Int16 0, the centre and the radius, read back in
            // the same order.
            f.WriteInt16(0);
            f.WritePoint3d(Circle);
            f.WriteDouble(Radius);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            var dim = f.ReadInt16();
            Circle = f.ReadPoint3d();
            Radius = f.ReadDouble();
        }

        public override void Transform(Matrax3d m)
        {
            this.Circle = Circle.Transform(m);

            // The radius is sent through the matrix as an X-axis vector, so the new radius is that
            // vector's length, taken from the scale along X.
            Vector3d vr = new Vector3d(Radius, 0, 0);

            vr = vr.Transform(m);
            Radius = vr.Length();
        }


        [EntityAttribute(Matching = true)]
        [Category("圆")]
        [DisplayName("半径")]
        public double Radius
        {
            set
            {
                radius = value;
            }
            get
            {
                return radius;
            }
        }

    }
}
