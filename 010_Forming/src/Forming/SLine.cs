/*
 * A straight segment between two points that implements Linear, with a settable start and end, an
 * axis-aligned bound, and intersection with another Linear. Two SLines are tested by checking that
 * each one's endpoints fall on opposite sides of the other's line. Crossings with an ArcLine are
 * handed to ArcLine.
 */
using System.Runtime.CompilerServices;

namespace Forming
{
    public class SLine : Linear {
        Pointf sp;
        Pointf ep;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public SLine(Pointf spt, Pointf ept) {
            this.sp = spt;
            this.ep = ept;
        }

        public Pointf Start {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.sp; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set {
                this.sp = value;
            }
        }

        public Pointf End {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return this.ep; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set {
                this.ep = value;
            }
        }

        public Boundf Bound {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return new Boundf(this.sp, this.ep);
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private int Dir(float a) {
            // Signed distances within 1e-5 count as on the line. If both ends lie on the other
            // line they compare equal and nothing is returned, so collinear overlaps yield null.
            if (a < 0.00001 && a > -0.00001) {
                return 0;
            } else if (a > 0) {
                return 1;
            } else {
                return -1;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Pointf[] Intersect(Linear s) {
            // Bounds that do not meet rule out a crossing before any vector work.
            if (this.Bound.Intersect(s.Bound) == 0) {
                return null;
            }
            if (s is SLine) {
                SLine sl = (SLine)s;
                var v1 = sl.ep - sl.sp;
                var v2 = v1.Normal();
                var v3 = v2.R90;
                // v3 is the unit normal of sl, so these are the signed distances of this segment's
                // ends from sl's line.
                var ndis1 = v3 * (this.sp - sl.sp);
                var ndis2 = v3 * (this.ep - sl.sp);
                var dir1 = Dir(ndis1);
                var dir2 = Dir(ndis2);
                if (dir1 == dir2) {
                    return null;
                }

                var v4 = this.ep - this.sp;
                v3 = v4.Normal().R90;
                ndis1 = v3 * (sl.sp - this.sp);
                ndis2 = v3 * (sl.ep - this.sp);
                dir1 = Dir(ndis1);
                dir2 = Dir(ndis2);
                if (dir1 == dir2) {
                    return null;
                }

                // Fraction along sl at which it meets this segment's line. Example: this
                // (0,0)-(10,0) and sl (5,-5)-(5,5) give distances of opposite sign and size 5, so
                // the fraction is 0.5 and the point is (5,0).
                var per = ndis1 / (ndis1 - ndis2);
                var cp = sl.sp + (sl.ep - sl.sp) * per;
                return new Pointf[] { cp };
            } else if (s is ArcLine) {
                return (s as ArcLine).Intersect(this);
            }
            // Any other kind of Linear gives null.
            return null;
        }
    }
}
