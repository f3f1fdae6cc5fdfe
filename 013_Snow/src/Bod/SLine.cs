/*
 * Builds the segment where a line crosses a triangle, given each vertex's sign of -1, 0 or 1. The
 * constructor records zero-sign vertices through setPoint. While fewer than two ends are set, it
 * also records, through setEdge, where the line crosses each edge whose two vertices have opposite
 * nonzero signs. Both helpers fill the start first and then the end, and they swap the two so that
 * StartDist never exceeds EndDist, which Intersect relies on.
 */
using Grand;
namespace Snow.Bod {
    class SLine {
        public Grand.Line3d Line;
        public Grand.Point3d StartPos;
        public Grand.Point3d EndPos;
        public double StartDist;
        public double EndDist;
        public SPointType StartType;
        public SPointType MiddleType;
        public SPointType EndType;
        public SPoint StartPoint;
        public SPoint EndPoint;
        /// <summary>
        /// Counts the ends filled so far, from 0 to 2; setPoint and setEdge do nothing once it is
        /// 2.
        /// </summary>
        int index;
        public SLine(Grand.Line3d line, STriangle face, int[] sign) {
            this.Line = line;
            this.index = 0;
            if (sign[0] == 0) {
                this.setPoint(face[0]);
                // If the other two signs match, this vertex is the only contact, so it fills both
                // ends: signs (0, 1, 1) collapse the segment to face[0].
                if (sign[1] == sign[2]) {
                    this.setPoint(face[0]);
                }
            }
            if (sign[1] == 0) {
                this.setPoint(face[1]);
                if (sign[0] == sign[2]) {
                    this.setPoint(face[1]);
                }
            }
            if (sign[2] == 0) {
                this.setPoint(face[2]);
                if (sign[0] == sign[1]) {
                    this.setPoint(face[2]);
                }
            }
            // Signs (0, 1, -1) give face[0] plus the crossing of edge face[1]-face[2]; signs (1,
            // 1, -1) give the crossings of both edges that meet at face[2].
            if (this.index != 2) {
                if ((sign[0] == 1 && sign[1] == -1) || (sign[0] == -1 && sign[1] == 1)) {
                    this.setEdge(face[0], face[1]);
                }
                if ((sign[1] == 1 && sign[2] == -1) || (sign[1] == -1 && sign[2] == 1)) {
                    this.setEdge(face[1], face[2]);
                }
                if ((sign[2] == 1 && sign[0] == -1) || (sign[2] == -1 && sign[0] == 1)) {
                    this.setEdge(face[2], face[0]);
                }
            }
        }

        public static double TOL = 1.000000013351432e-10;
        public bool Intersect(SLine segment) {
            // Touching counts as no hit: with this at [0, 1] and segment at [1, 2], 1 < 1 + TOL
            // returns false, so the overlap must be at least TOL.
            if (this.EndDist < segment.StartDist + TOL || segment.EndDist < this.StartDist + TOL) {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Returns 0 when both ends are the same vertex, 1 for two different vertices, and 2 when
        /// either end is an edge crossing.
        /// </summary>
        public int GetStrong() {
            if (this.StartType == SPointType.POINT && this.EndType == SPointType.POINT) {
                if (this.StartPoint == this.EndPoint) {
                    return 0;
                }
                return 1;
            }
            return 2;
        }

        bool setPoint(SPoint pt) {
            if (this.index == 0) {
                this.StartPoint = pt;
                this.StartType = SPointType.POINT;
                this.StartDist = this.Line.Distance(pt.Point);
                this.StartPos = this.StartPoint.Point;
                ++this.index;
                return true;
            }
            if (this.index == 1) {
                this.EndPoint = pt;
                this.EndType = SPointType.POINT;
                this.EndDist = this.Line.Distance(pt.Point);
                this.EndPos = this.EndPoint.Point;
                ++this.index;
                // Two vertex ends mean the segment runs along a triangle edge; otherwise it
                // crosses the face.
                this.MiddleType = this.StartType == SPointType.POINT ? SPointType.EDGE : SPointType.FACE;
                if (this.StartDist > this.EndDist) {
                    this.swapEnds();
                }
                return true;
            }
            return false;
        }
        bool setEdge(SPoint sp, SPoint ep) {
            // The crossing is taken with the infinite line through sp in direction ep - sp; sp
            // becomes the end's vertex, while the crossing point goes into the position field.
            Grand.Line3d el = new Grand.Line3d(sp.Point, ep.Point - sp.Point);
            if (this.index == 0) {
                this.StartPoint = sp;
                this.StartType = SPointType.EDGE;
                this.StartPos = this.Line.Intersection(el);
                this.StartDist = this.Line.Distance(this.StartPos);
                this.MiddleType = SPointType.FACE;
                ++this.index;
                return true;
            }
            if (this.index == 1) {
                this.EndPoint = sp;
                this.EndType = SPointType.EDGE;
                this.EndPos = this.Line.Intersection(el);
                this.EndDist = this.Line.Distance(this.EndPos);
                this.MiddleType = SPointType.FACE;
                ++this.index;
                if (this.StartDist > this.EndDist) {
                    this.swapEnds();
                }
                return true;
            }
            return false;
        }
        /// <summary>
        /// Swaps distance, type, vertex and position as a group so that each end's four values stay
        /// matched.
        /// </summary>
        void swapEnds() {
            double td = this.StartDist;
            this.StartDist = this.EndDist;
            this.EndDist = td;
            SPointType tt = this.StartType;
            this.StartType = this.EndType;
            this.EndType = tt;
            SPoint tv = this.StartPoint;
            this.StartPoint = this.EndPoint;
            this.EndPoint = tv;
            Grand.Point3d tp = this.StartPos;
            this.StartPos = this.EndPos;
            this.EndPos = tp;
        }
    }
}
