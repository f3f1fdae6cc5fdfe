/*
 * A float circular arc stored as center, radius and start and end angles in radians, with the
 * sweep always measured forward from SAngle to EAngle, so spans that cross zero are handled by
 * adding whole turns. It can be built directly or from a chord and a bulge, and it reports derived
 * angles, points and bulge. Bounds and intersection work go to the double-precision Arc2d, which
 * is built as a temporary copy on each call.
 */
using System;

namespace Grand
{
    public struct Arcf
    {
        public Pointf Center;
        public float Radius;
        public float SAngle;
        public float EAngle;

        public Arcf(Pointf cpt, float r, float sa, float ea)
        {
            Center = cpt; Radius = r; SAngle = sa; EAngle = ea;
        }

        /// <summary>
        /// Builds the arc through sp and ep from a bulge. A negative bulge swaps the endpoints and
        /// negates the value, so the stored arc still runs forward from SAngle to EAngle. Center is
        /// sp plus the derived offset mL4, and Radius is that offset's length, so sp lies on the
        /// circle by construction.
        /// </summary>
        public Arcf(Pointf sp, Pointf ep, float bulge)
        {
            if (bulge < 0)
            {
                var mm = sp; sp = ep; ep = mm;
                bulge = -bulge;
            }
            var mL = (ep - sp) * 0.5f;//弦长

            var mL2 = -(mL.R90 * bulge);

            var mL1 = (mL + mL2) * 0.5f;
            var mL3 = mL1.R90 / bulge;
            var mL4 = mL1 + mL3;


            this.Center = sp + mL4;
            this.Radius = mL4.Length();

            this.SAngle = (sp - this.Center).Angle();
            this.EAngle = (ep - this.Center).Angle();

        }

        public float TotalAngle
        {
            get
            {
                var ea = this.EAngle;

                // Adds whole turns until the end is not below the start. For example, SAngle 5 and
                // EAngle 1 give 1+2π≈7.283 and a span of about 2.283. Equal angles give 0, not a
                // full circle.
                for (; ea < this.SAngle; ea += 2 * (float)Math.PI) ;

                ea = ea - this.SAngle;
                return ea;
            }
        }

		/// <summary>
		/// Normalizes all three angles. When the start is not past the end it tests a plain range;
		/// otherwise the range wraps through zero and is split into [0, ea] and [sa, 2π]. WC widens
		/// each bound slightly.
		/// </summary>
		public bool ContainsAngle(double angle) {
			angle = Arc2d.NormalizeAngle (angle);
			var sa = Arc2d.NormalizeAngle (this.SAngle);
			var ea = Arc2d.NormalizeAngle (this.EAngle);
			if (sa <= ea) {
				return angle >= sa - WC && angle <= ea + WC;
			} else {
				if (angle >= 0 && angle <= ea + WC) return true;
				return angle >= sa - WC && angle <= Math.PI * 2;
			}


		}

        public Pointf GetPointAtAngle(float angle)
        {
            return new Pointf(
               (float)(this.Center.X + this.Radius * Math.Cos(angle)),
               (float)(this.Center.Y + this.Radius * Math.Sin(angle)));
        }

        public Pointf StartPoint { get { return this.GetPointAtAngle(this.SAngle); } }
        public Pointf EndPoint { get { return this.GetPointAtAngle(this.EAngle); } }
        public Pointf MidPoint { get { return this.GetPointAtAngle(this.MidAngle); } }

        public float MidAngle
        {
            get
            {
                var ea = this.EAngle;
                // Half the forward sweep is added to SAngle, so the result can exceed 2π: 5 and 1
                // give about 6.14. Cos and Sin in GetPointAtAngle still handle such values.
                for (; ea < this.SAngle; ea += 2 * (float)Math.PI) ;
                ea =(ea-this.SAngle) / 2;
                return this.SAngle + ea;
            }
        }

        public double GetBulge()
        {
            // The bulge is the tangent of a quarter of the sweep. A half circle of π gives
            // tan(π/4)=1, the bulge the second constructor takes for that arc.
            return Math.Tan( TotalAngle / 4);
        }

        public Boundf GetBound()
        {
            var tt = new Arc2d(new Point2d(Center.X, Center.Y), SAngle, EAngle, Radius);
            var rt = tt.Bounds();
            return new Boundf((float)rt.X1,(float)rt.Y1, (float)rt.X2,(float)rt.Y2);
        }
        public int Intersect(Boundf box)
        {
            var tt = new Arc2d(new Point2d(Center.X, Center.Y), SAngle, EAngle, Radius);
            return tt.Intersect(new Bound2d(new Point2d(box.X1, box.Y1), new Point2d(box.X2, box.Y2)));
        }

        /// <summary>
        /// Intersects the arc with the line through sp along v. It returns null when Arc2d does,
        /// and otherwise returns each point narrowed to float in the same order.
        /// </summary>
        public Pointf[] Intersections(Pointf sp, Vectorf v)
        {
            var tt = new Arc2d(new Point2d(Center.X, Center.Y), SAngle, EAngle, Radius);
            var rt= tt.IntersectPoint( new Line2d(new Point2d(sp.X, sp.Y), new Vector2d(v.X,v.Y) ));
            if (rt == null) return null;
            var pp= new Pointf[rt.Length];
            for (int i = 0; i < rt.Length; i++)
            {
                pp[i] =new Pointf((float)rt[i].X, (float)rt[i].Y);
            }
            return pp;
        }
        static float WC = 8.881784E-16f;
    }
}
