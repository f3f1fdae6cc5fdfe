/*
 * Models a circle as a center and a radius. Drawing prompts for the center and then for a point
 * that sets the radius, while DrawCircleJig shows a live preview. The circle offers five grips:
 * dragging the center grip moves the circle, and dragging any of the four quadrant grips sets a
 * new radius. Serialization appends the center and the radius after the Entity fields.
 */
namespace Snow
{
    using System.Drawing;
    using Grand;

    public class AcCircle2D : Entity
    {
        private double mRadius;
        private Point2d mCircle;

        public AcCircle2D()
        {
        }

        public AcCircle2D(Point2d pt, double r)
        {
            this.mCircle = pt;
            this.mRadius = r;
        }

        internal static void _DrawCircle(Editor t)
        {
            PromptPointResult result = t.GetPoint("指定圆心");
            if (result.Status == PromptStatus.OK)
            {
                t.StartRecord();
                PromptPointResult result2 = t.GetPoint("指定半径", new DrawCircleJig(result.Value.To2d()));
                if (result2.Status == PromptStatus.OK)
                {
                    Point2d center = result.Value.To2d();
                    // The constructor skips the Radius setter, so a radius below 1, including 0
                    // when both picked points coincide, is kept as it is.
                    AcCircle2D entity = new AcCircle2D(center, (result.Value.To2d() - result2.Value.To2d()).Length());
                    t.AddEntity(entity, true);
                    t.EndRecord();
                }
            }
        }

        public override void Draw(Geometry g)
        {
            g.DrawCircle(this.mCircle.To3d(), this.mRadius);
        }

        /// <summary>
        /// The grip Data values are 0 for the center and 1–4 for the right, top, left and bottom
        /// quadrant points.
        /// </summary>
        public override void GetGripPoints(System.Collections.Generic.List<Grip> gs)
        {
            gs.Add(new Grip(this.mCircle, 0));
            gs.Add(new Grip(this.mCircle + new Vector2d(this.mRadius, 0.0), 1));
            gs.Add(new Grip(this.mCircle + new Vector2d(0.0, this.mRadius), 2));
            gs.Add(new Grip(this.mCircle + new Vector2d(-this.mRadius, 0.0), 3));
            gs.Add(new Grip(this.mCircle + new Vector2d(0.0, -this.mRadius), 4));
        }

        /// <summary>
        /// A quadrant grip sets the new radius to the length of its offset from the center after
        /// the drag. For example, with radius 5, dragging the right grip by (3,4) gives (8,4), so
        /// the radius becomes about 8.94.
        /// </summary>
        public override void MoveGripPoints(Grip gp, Vector3d offset)
        {
            switch (((int) gp.Data))
            {
                case 0:
                    this.mCircle += gp.V;
                    return;

                case 1:
                    this.Radius = (gp.V.To2d() + new Vector2d(this.mRadius, 0.0)).Length();
                    return;

                case 2:
                    this.Radius = (gp.V.To2d() + new Vector2d(0.0, this.mRadius)).Length();
                    return;

                case 3:
                    this.Radius = (gp.V.To2d() + new Vector2d(-this.mRadius, 0.0)).Length();
                    return;

                case 4:
                    this.Radius = (gp.V.To2d() + new Vector2d(0.0, -this.mRadius)).Length();
                    return;
            }
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            this.mCircle = f.ReadPoint2d();
            this.mRadius = f.ReadDouble();
        }

        /// <summary>
        /// Only the center is mapped by the matrix, so a scaling matrix leaves the radius
        /// unchanged.
        /// </summary>
        public override void Transform(Matrax3d m)
        {
            this.mCircle = m * this.mCircle;
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WritePoint2d(this.mCircle);
            f.WriteDouble(this.mRadius);
        }

        public Point2d Center
        {
            get
            {
                return this.mCircle;
            }
            set
            {
                this.mCircle = value;
            }
        }

        /// <summary>
        /// The setter takes the absolute value and then enforces a minimum of 1: -3 becomes 3, and
        /// 0.5 becomes 1.
        /// </summary>
        public double Radius
        {
            get
            {
                return this.mRadius;
            }
            set
            {
                if (value < 0.0)
                {
                    value = -value;
                }
                this.mRadius = (value < 1.0) ? 1.0 : value;
            }
        }

        /// <summary>
        /// Previews a circle whose radius is the distance from the fixed center to the cursor.
        /// </summary>
        private class DrawCircleJig : DrawJig
        {
            internal Point2d Pt;

            public DrawCircleJig(Point2d pt)
            {
                this.Pt = pt;
            }

            public override void WorldDraw(Point3d pt, Geometry g)
            {
                g.SetColor(Color.White);
                g.DrawCircle(this.Pt.To3d(), (pt.To2d() - this.Pt).Length());
            }
        }
    }
}
