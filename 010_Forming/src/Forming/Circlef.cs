/*
 * A float circle with centre and radius that offers circle-circle crossings, tangent points from
 * an outside point, and tests against a line and a box. The line and box tests convert to the
 * Arith types Circle2d and Bounds2d and delegate to them, while Tangent reuses the circle-circle
 * routine.
 */
using System;

using Arith;
using System.Runtime.CompilerServices;

namespace Forming {
    public struct Circlef {
        public Pointf Center;
        public float Radius;

        /// <summary>
        /// A tolerance of 2^-50, used by the coincident-centre and touching tests.
        /// </summary>
        static float zero = 1f / (float)(1L << 50);
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Circlef(Pointf cp, float r) {
            this.Center = cp;
            this.Radius = r;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Pointf[] Intersections(Circlef A) {
            Vectorf vec = A.Center - this.Center;
            float vl = vec.Length();
            // Concentric circles yield null, whatever their radii.
            if (vl <= zero) {
                return null;
            }

            // When the circles touch, the single point lies on the center line at this radius,
            // away from the other center when this circle touches the larger one from inside.
            if (Math.Abs(vl - A.Radius - this.Radius) < zero || Math.Abs(vl - Math.Abs(A.Radius - this.Radius)) < zero) {
                Pointf pt = (A.Radius > this.Radius && Math.Abs(vl - (A.Radius - this.Radius)) < zero)
                    ? this.Center - vec / vl * this.Radius : this.Center + vec / vl * this.Radius;
                return new Pointf[] { pt };
            } else if (vl > A.Radius + this.Radius || vl < Math.Abs(A.Radius - this.Radius)) {
                return null;
            }
            var Rs = this.Radius * this.Radius;
            // k is the fraction of the centre distance at which the common chord crosses the
            // centre line, (r1²-r2²+d²)/(2d²). Example: radii 5 and 5 at distance 8 give k 0.5, pv
            // (4,0) and a half-chord of 3, so the points are (4,±3) relative to this centre.
            var k = ((Rs - A.Radius * A.Radius) / (vl * vl) + 1) / 2;
            var pv = vec * k;
            var nl = pv.Length();
            var hv = (float)Math.Sqrt(Rs - nl * nl);
            Vectorf r = vec / vl;
            var hw = r.R90 * hv;
            return new Pointf[] { Center + (pv - hw), Center + (hw + pv) };
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Pointf[] Tangent(Pointf pt) {
            // A non-positive radius or a point inside gives no tangents, and a point exactly on
            // the circle is its own tangent point.
            if(Radius <= 0) {
                return null;
            }
            var vec = pt - Center;
            var nl = vec.Length();
            if (nl < Radius) {
                return null;
            } else if (nl == Radius) {
                return new Pointf[] { Center + vec };
            }
            // Thales: the tangent points lie on the circle over the segment from the centre to pt.
            var c1 = new Circlef(Center + vec / 2, nl / 2);
            return this.Intersections(c1);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Pointf[] Intersections(Pointf sp, Vectorf v) {
            // Circle2d computes the line crossings in doubles, and they are narrowed back to
            // floats; a null result is passed through.
            var pt2s = new Circle2d(new Point2d(this.Center.X, this.Center.Y), this.Radius).Intersection(new Point2d(sp.X, sp.Y), new Vector2d(v.X, v.Y));
            if (pt2s == null) {
                return null;
            }
            var pt3s = new Pointf[pt2s.Length];
            for (int i = 0; i < pt2s.Length; i++) {
                pt3s[i] = new Pointf((float)pt2s[i].X, (float)pt2s[i].Y);
            }
            return pt3s;
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        public int Intersect(Boundf box) {
            Circle2d circle = new Circle2d(new Point2d(this.Center.X, this.Center.Y), this.Radius);
            Bounds2d b = new Bounds2d(box.MinX, box.MinY, box.MaxX, box.MaxY);
            return circle.Intersect(b);
        }
    }
}
