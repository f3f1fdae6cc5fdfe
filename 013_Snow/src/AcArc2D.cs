/*
 * Models an arc as the inherited circle center and radius plus a start and an end angle, both
 * stored as floats. Interactive drawing takes three points, and DrawArcJig previews each cursor
 * position by rebuilding the arc through Creator. Creator also serves grip edits: moving the
 * start, end or middle grip rebuilds the whole arc from the three edited points. Serialization
 * writes the circle fields first and then appends the two angles.
 */
namespace Snow
{
    using System;
    using System.Drawing;
    using Grand;

    public class AcArc2D : AcCircle2D
    {
        /// <summary>
        /// Angles are kept in radians as floats, so they carry less precision than the double
        /// center and radius; the properties below normalize every assigned value.
        /// </summary>
        private float mSAngle;
        private float mEAngle;

        public AcArc2D()
        {
        }

        /// <summary>
        /// Assigns through StartAngle and EndAngle so that both angles are normalized.
        /// </summary>
        public AcArc2D(Point2d pt, double r, double sa, double ea) : base(pt, r)
        {
            this.StartAngle = sa;
            this.EndAngle = ea;
        }

        /// <summary>
        /// Returns a point on the full circle, not only on the arc, at an angle in radians; for
        /// example, center (1,1), radius 2 and angle 0 give (3,1).
        /// </summary>
        public Point2d GetPoint(double angle)
        {
            return new Point2d(this.Center.X + (this.Radius * Math.Cos(angle)), this.Center.Y + (this.Radius * Math.Sin(angle)));
        }

        /// <summary>
        /// Recording starts only after the first point is accepted, so cancelling that first prompt
        /// leaves nothing open.
        /// </summary>
        internal static void _DrawArc(Editor t)
        {
            PromptPointResult result = t.GetPoint("指定圆弧的起点");
            if (result.Status == PromptStatus.OK)
            {
                t.StartRecord();
                PromptPointResult result2 = t.GetPoint("指定圆弧第二个点", new RubberLineJig(null, result.Value));
                if (result2.Status == PromptStatus.OK)
                {
                    PromptPointResult result3;
                    AcArc2D entity;
                    // Prompts for the end point again until Creator can build an arc, for example
                    // when the user picks a point that duplicates an earlier one.
                    do
                    {
                        result3 = t.GetPoint("指定圆弧的终点", new DrawArcJig(result.Value.To2d(), result2.Value.To2d()));
                        if (result3.Status != PromptStatus.OK)
                        {
                            return;
                        }
                        Point3d pt = result.Value;
                        entity = Creator(pt.To2d(), result2.Value.To2d(), result3.Value.To2d());
                    }
                    while (entity == null);
                    t.AddEntity(entity, true);
                    t.EndRecord();
                }
            }
        }

        /// <summary>
        /// Finds the circle through three points as the intersection of the perpendicular bisectors
        /// of chords pt1-pt2 and pt2-pt3. It returns null if any two points coincide or if the
        /// bisectors give no intersection, which is the case for collinear points because their
        /// bisectors are parallel.
        /// </summary>
        public static AcArc2D Creator(Point2d pt1, Point2d pt2, Point2d pt3)
        {
            if (((pt1 == pt2) || (pt3 == pt2)) || (pt1 == pt3))
            {
                return null;
            }
            Vector2d vector = pt2 - pt1;
            Vector2d vector2 = pt3 - pt2;
            // Each line passes through the midpoint of a chord and runs perpendicular to that
            // chord.
            Line2d line = new Line2d(pt1 + (vector * 0.5), vector.Normal().Rotate90());
            Line2d line2 = new Line2d(pt2 + (vector2 * 0.5), vector2.Normal().Rotate90());
            Point2d? nullable = line.Intersect(line2);
            if (!nullable.HasValue)
            {
                return null;
            }
            Vector2d vector3 = nullable.Value - pt1;
            // The radius is measured to pt1; pt2 and pt3 lie at the same distance by construction.
            double r = vector3.Length();
            // The sign of this product decides which outer point becomes the start angle. Choosing
            // it this way keeps pt2 inside the sweep that TotalAngle measures upward from the
            // start angle.
            if ((vector % (pt3 - pt1)) > 0.0)
            {
                return new AcArc2D(nullable.Value, r, (pt1 - nullable.Value).Angle(), (pt3 - nullable.Value).Angle());
            }
            return new AcArc2D(nullable.Value, r, (pt3 - nullable.Value).Angle(), (pt1 - nullable.Value).Angle());
        }

        public override void Draw(Geometry g)
        {
            g.DrawArc(base.Center.To3d(), base.Radius, (double) this.mSAngle, (double) this.mEAngle);
        }

        /// <summary>
        /// The grip Data values are 0 for the center, 1 for the start, 2 for the end and 3 for the
        /// middle point; MoveGripPoints depends on this numbering.
        /// </summary>
        public override void GetGripPoints(System.Collections.Generic.List<Grip> gs)
        {
            gs.Add(new Grip(base.Center, 0));
            gs.Add(new Grip(this.StartPoint, 1));
            gs.Add(new Grip(this.EndPoint, 2));
            gs.Add(new Grip(this.MidPoint, 3));
        }

        /// <summary>
        /// The move vector comes from gp.V, not from offset. Moving the center grip shifts the arc
        /// and leaves its radius and angles unchanged.
        /// </summary>
        public override void MoveGripPoints(Grip gp, Vector3d offset)
        {
            int num = (int) gp.Data;
            if (num == 0)
            {
                base.Center += gp.V;
            }
            else
            {
                // Shifts the grip number so that 1–3 index the start, end and middle points in the
                // array below.
                num--;
                Point2d[] pointdArray = new Point2d[] { this.StartPoint, this.EndPoint, this.MidPoint };
                pointdArray[num] += gp.V;
                // Creator takes its points in the order start, middle, end. If the edited points
                // cannot form an arc, the current arc stays unchanged.
                AcArc2D td = Creator(pointdArray[0], pointdArray[2], pointdArray[1]);
                if (td != null)
                {
                    this.SetData(td);
                }
            }
        }

        /// <summary>
        /// Must read in the same order that WriteFiele writes: base fields first, then the start
        /// angle and the end angle. The raw fields are set directly, so no normalization happens on
        /// read.
        /// </summary>
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            this.mSAngle = f.ReadFloat();
            this.mEAngle = f.ReadFloat();
        }

        /// <summary>
        /// Assigning Radius goes through the base setter, which clamps any value below 1 up to 1.
        /// </summary>
        private void SetData(AcArc2D a)
        {
            base.Center = a.Center;
            base.Radius = a.Radius;
            this.mSAngle = a.mSAngle;
            this.mEAngle = a.mEAngle;
        }

        /// <summary>
        /// Only the center is mapped by the matrix; the radius and both angles stay as they are.
        /// </summary>
        public override void Transform(Matrax3d m)
        {
            base.Transform(m);
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteFloat(this.mSAngle);
            f.WriteFloat(this.mEAngle);
        }

        public double EndAngle
        {
            get
            {
                return (double) this.mEAngle;
            }
            set
            {
                this.mEAngle = (float) Arc2d.NormalizeAngle(value);
            }
        }

        public Point2d EndPoint
        {
            get
            {
                return this.GetPoint((double) this.mEAngle);
            }
        }

        /// <summary>
        /// Finds the point halfway along the sweep. For example, a start of 4.712 and an end of
        /// 1.571 give a TotalAngle of 3.142, so the middle point sits at angle 6.283, which is the
        /// rightmost point of the circle.
        /// </summary>
        public Point2d MidPoint
        {
            get
            {
                return this.GetPoint(this.StartAngle + (this.TotalAngle * 0.5));
            }
        }

        public double StartAngle
        {
            get
            {
                return (double) this.mSAngle;
            }
            set
            {
                this.mSAngle = (float) Arc2d.NormalizeAngle(value);
            }
        }

        public Point2d StartPoint
        {
            get
            {
                return this.GetPoint((double) this.mSAngle);
            }
        }

        /// <summary>
        /// Adds 2π to the end angle until it is at least the start angle, so the sweep always runs
        /// upward from the start. Equal angles give a sweep of 0.
        /// </summary>
        public double TotalAngle
        {
            get
            {
                double endAngle = this.EndAngle;
                while (endAngle < ((double) this.mSAngle))
                {
                    endAngle += 6.2831853071795862;
                }
                return (endAngle - ((double) this.mSAngle));
            }
        }

        /// <summary>
        /// Keeps the first two picked points fixed and uses the cursor as the third. It draws the
        /// arc whenever Creator succeeds, and it always draws a line from the second point to the
        /// cursor.
        /// </summary>
        private class DrawArcJig : DrawJig
        {
            internal Point2d Pt1;
            internal Point2d Pt2;

            public DrawArcJig(Point2d pt1, Point2d pt2)
            {
                this.Pt1 = pt1;
                this.Pt2 = pt2;
            }

            public override void WorldDraw(Point3d pt, Geometry g)
            {
                g.SetColor(Color.White);
                AcArc2D td = AcArc2D.Creator(this.Pt1, this.Pt2, pt.To2d());
                if (td != null)
                {
                    td.Draw(g);
                }
                g.DrawLine(this.Pt2, pt.To2d());
            }
        }
    }
}
