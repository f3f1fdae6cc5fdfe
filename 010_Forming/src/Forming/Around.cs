/*
 * Builds the outline that lies a fixed distance around an open polyline of bulged vertices, and
 * hands its pieces to whichever consumer is installed. The constructor cleans the vertices into
 * pts, stores the unit direction of each segment in nvecs and stores the turn sign at each inner
 * vertex in dirs. GetPath, GetBound and Intersect each first set createArc and createEdge, then
 * call MidAround. MidAround walks the start cap, the first segment, the middle segments, the last
 * segment and the end cap in that order, so the delegates must be assigned before any walk. Every
 * walk widens the distance by gapDis, and a two-vertex loop whose bulges are both 1 skips the walk
 * and is treated as one circle.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Forming {

    /// <summary>
    /// The delegates stay set to the last consumer between calls, so walks on one instance must not
    /// overlap.
    /// </summary>
    public class Around {
        /// <summary>
        /// 所有倒角点
        /// </summary>
        List<VertexF> pts;
        /// <summary>
        /// 所有倒角矢量
        /// </summary>
        List<Vectorf> nvecs;
        /// <summary>
        /// 倒角方向
        /// </summary>
        List<int> dirs;

        /// <summary>
        /// 圆弧的分割数
        /// </summary>
        int sw = 3;
        /// <summary>
        /// Eighths of a turn for the end cap, set from the constructor like sw; AddStep turns π/4
        /// per unit, so the default 3 gives 135°.
        /// </summary>
        int ew = 3;

        /// <summary>
        /// Receives each arc and its traversal sign; a negative sign means the consumer runs the
        /// arc from its end angle back to its start angle.
        /// </summary>
        Action<Arcf, int> createArc;
        /// <summary>
        /// Receives each straight piece, from its first point to its second.
        /// </summary>
        Action<Pointf, Pointf> createEdge;

        /// <summary>
        /// 微距距离
        /// </summary>
        static float gapDis = 10;

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public Around(IList<VertexF> pts, int swg, int ewg) {
            // The lists are sized to the input, but AddVertex may drop or merge points. Afterwards
            // nvecs has one entry fewer than pts, and once there is a segment dirs has one fewer
            // than nvecs.
            this.pts = new List<VertexF>(pts.Count);
            this.nvecs = new List<Vectorf>(pts.Count);
            this.dirs = new List<int>(pts.Count);
            for (int i = 0; i < pts.Count; i++) {
                this.AddVertex(pts[i]);
            }
            this.sw = swg;
            this.ew = ewg;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void AddVertex(VertexF v) {
            if (this.pts.Count == 0) {
                this.pts.Add(v);
                return;
            }
            //v2
            var vc = v.Point - this.pts[this.pts.Count - 1].Point;
            //微距过滤
            if (Math.Abs(vc.X) < gapDis && Math.Abs(vc.Y) < gapDis) {
                // A point within gapDis of the last kept point on both axes is dropped; for
                // example, (0,0) followed by (6,-4) keeps only (0,0).
                return;
            }
            // Unit direction of the new segment, compared by dot product with the previous
            // direction below.
            vc = vc.Normal();
            if (this.nvecs.Count > 0) {
                // An absolute dot product above 0.9998 means the two segments are parallel or
                // reversed within about 1.1°. When neither end is bulged, the shared point is
                // removed along with its direction and turn, and v is re-added against the point
                // before it, so a collinear run collapses to its ends.
                if (Math.Abs(nvecs[nvecs.Count - 1] * vc) > 0.9998f
                    && this.pts[this.pts.Count - 1].Bulge == 0
                    && v.Bulge == 0) { //如果方向接近而且当前节点的bulge也为0，则过滤节点
                    this.pts.RemoveAt(this.pts.Count - 1);
                    this.nvecs.RemoveAt(this.nvecs.Count - 1);
                    if (this.dirs.Count > 0) {
                        this.dirs.RemoveAt(this.dirs.Count - 1);
                    }
                    this.AddVertex(v);
                    return;
                } else {
                    // Turn sign at the last kept point, from the previous direction to the new
                    // one, so dirs[i-1] belongs to pts[i].
                    dirs.Add(nvecs[nvecs.Count - 1].Position(vc));
                }
            }
            this.pts.Add(v);
            this.nvecs.Add(vc);

        }

        /// <summary>
        /// 连接点倒角
        /// </summary>
        /// <param name="cp"></param>
        /// <param name="rds"></param>
        /// <param name="sp"></param>
        /// <param name="ep"></param>
        /// <param name="dir"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void JoinTwoPoint(Pointf cp, float rds, Pointf sp, Pointf ep, int dir) {
            // Ends closer than 1 on both axes emit nothing, which skips joins at corners that are
            // smooth or nearly smooth.
            if (Math.Abs(sp.X - ep.X) < 1 && Math.Abs(sp.Y - ep.Y) < 1) {
                return;
            }
            // When dir is negative the ends are swapped before the angles are taken. The Arcf then
            // spans the same angular range either way, and the sign passed on chooses which end
            // the consumer starts from.
            if (dir < 0) {
                MathUtil.Swap(ref sp, ref ep);
            }
            var csp = sp - cp;
            var cep = ep - cp;
            this.createArc(new Arcf(cp, rds, csp.Angle(), cep.Angle()), dir);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private int GetRound(float v) {
            if (v > 0) {
                return 1;
            }
            if (v < 0) {
                return -1;
            }
            return 0;
        }
        /// <summary>
        /// 端点延伸倒角
        /// </summary>
        /// <param name="sw">倒角圆圈的分割数</param>
        /// <param name="rds"></param>
        /// <param name="cp"></param>
        /// <param name="ep"></param>
        /// <param name="dir"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void AddStep(int sw, float rds, Pointf cp, Pointf ep, int dir) {
            // A negative count marks the end cap, where the rounding arc is emitted before the
            // stub instead of after it, matching the walking order.
            bool revert = false;
            if (sw < 0) {
                revert = true;
                sw = -sw;
            }
            if (sw == 0) {
                return;
            }
            var v = ep - cp;
            // π/4 per unit, so sw 3 rotates the radius vector by 135°; the rotation is negated
            // when dir is 1.
            double step = Math.PI * (sw / 4f);
            if (dir == 1) {
                step = -step;
            }
            v = v.Rotate(step);
            // The stub runs along v90, perpendicular to the rotated radius and scaled by 3. It is
            // drawn towards v3 at the start and away from it at the end, so the pieces stay end to
            // end.
            var v90 = v.R90;
            if (dir == 1) {
                v90 = -v90;
            }
            var v3 = cp + v;
            if (revert) {
                this.JoinTwoPoint(cp, rds, ep, v3, -dir);
                this.createEdge(v3, v3 + v90 * 3);
            } else {
                this.createEdge(v3 + v90 * 3, v3);
                this.JoinTwoPoint(cp, rds, v3, ep, dir);
            }
        }

        /// <summary>
        /// 开始处理倒角
        /// </summary>
        /// <param name="rds"></param>
        /// <param name="rep"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void InitAround(float rds, out Pointf rep) {
            // Requires at least two points; rep returns where the outline stands after the first
            // segment, so that MidAround can join from there.
            var p2 = this.pts[0];
            var p3 = this.pts[1];
            var cdir = -1;
            if (p2.Bulge != 0) {
                cdir = this.GetRound(p2.Bulge);
                // The bulge side is made to agree with the first turn, so the offset arc lies on
                // the same side as the rest of the outline.
                if (this.dirs.Count > 0 && cdir != this.dirs[0]) {
                    p2.Bulge = -p2.Bulge;
                    cdir = -cdir;
                }
                Arcf aec = new Arcf(p2.Point, p3.Point, p2.Bulge);
                // Growing the radius moves the arc outward by rds while keeping its centre and
                // angles.
                aec.Radius += rds;

                this.AddStep(this.sw, rds, p2.Point, p2.Bulge > 0 ? aec.StartPoint : aec.EndPoint, GetRound(p2.Bulge));
                this.createArc(aec, cdir);
                rep = p2.Bulge > 0 ? aec.EndPoint : aec.StartPoint;
            } else {
                // Offset of the first straight segment: its direction turned 90° and scaled by
                // rds, mirrored when the first turn is positive. With no turns at all, the default
                // side -1 is used.
                var v = this.nvecs[0].R90 * rds;
                if (this.dirs.Count > 0 && this.dirs[0] > 0) {
                    v = -v;
                }
                this.AddStep(this.sw, rds, p2.Point, p2.Point + v, this.dirs.Count > 0 ? this.dirs[0] : -1);
                this.createEdge(p2.Point + v, p3.Point + v);
                rep = p3.Point + v;
            }
            // With only two points there is neither a middle nor a last segment, so the end cap is
            // added here and EndAround is never reached.
            if (this.pts.Count == 2) {
                this.AddStep(-this.ew, rds, p3.Point, rep, -cdir);
            }
        }
        /// <summary>
        /// 结束倒角
        /// </summary>
        /// <param name="rds"></param>
        /// <param name="cep"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void EndAround(float rds, Pointf cep) {
            // Reached only with at least three points, so dirs holds the turn at the
            // second-to-last point.
            var p1 = this.pts[this.pts.Count - 2];
            var p2 = this.pts[this.pts.Count - 1];
            var dir = this.dirs[this.dirs.Count - 1];

            if (p1.Bulge != 0) {
                if (this.GetRound(p1.Bulge) != dir) {
                    p1.Bulge = -p1.Bulge;
                }
                Arcf arc = new Arcf(p1.Point, p2.Point, p1.Bulge);
                arc.Radius += rds;
                var spt = p1.Bulge > 0 ? arc.StartPoint : arc.EndPoint;
                var ept = p1.Bulge > 0 ? arc.EndPoint : arc.StartPoint;
                // Corner arc centred on the shared vertex, from the previous outline end cep to
                // the start of the offset arc.
                this.JoinTwoPoint(p1.Point, rds, cep, spt, dir);
                this.createArc(arc, dir);
                cep = ept;
            } else {
                var v = this.nvecs[this.nvecs.Count - 1].R90 * rds;
                if (this.dirs[this.dirs.Count - 1] > 0) {
                    v = -v;
                }
                Segment sl = new Segment(p1.Point + v, p2.Point + v);
                this.JoinTwoPoint(p1.Point, rds, cep, sl.Start, dir);
                this.createEdge(sl.Start, sl.End);
                cep = sl.End;
            }
            // The end cap uses the opposite sign because it is walked in reverse.
            this.AddStep(-this.ew, rds, p2.Point, cep, -dir);

            return;
        }
        /// <summary>
        /// 中间的倒角生成
        /// </summary>
        /// <param name="rds"></param>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private void MidAround(float rds) {
            if (this.pts.Count < 2) {
                return;
            }
            // Every offset uses w plus gapDis; for example, w 5 gives 15.
            rds += gapDis;
            this.InitAround(rds, out Pointf cep);
            if (this.pts.Count == 2) {
                return;
            }
            // Covers the segments from pts[1] up to the one ending at the second-to-last point,
            // since InitAround owns the first segment and EndAround the last. For segment i,
            // dirs[i-1] is the turn at its start and dirs[i] the turn at its end.
            for (var i = 1; i < this.pts.Count - 2; i++) {
                var p = this.pts[i];
                // The same turn at both ends keeps the offset on one side: a corner arc joins cep
                // to the offset arc or line, and cep moves to its far end. A bulged segment whose
                // ends turn differently goes to the else branch and is offset as if straight.
                if (p.Bulge != 0 && this.dirs[i - 1] == this.dirs[i]) {
                    if (this.GetRound(p.Bulge) != this.dirs[i - 1]) {
                        p.Bulge = -p.Bulge;
                    }
                    Arcf aec = new Arcf(p.Point, this.pts[i + 1].Point, p.Bulge);
                    aec.Radius += rds;

                    Pointf sp = aec.StartPoint;
                    Pointf ep = aec.EndPoint;
                    if (p.Bulge < 0) {
                        MathUtil.Swap(ref sp, ref ep);
                    }
                    this.JoinTwoPoint(p.Point, rds, cep, sp, this.dirs[i - 1]);
                    this.createArc(aec, this.dirs[i - 1]);
                    cep = ep;
                } else {
                    if (this.dirs[i - 1] == this.dirs[i]) {
                        var v = this.nvecs[i].R90 * rds;
                        if (this.dirs[i - 1] > 0) {
                            v = -v;
                        }
                        var sp = p.Point + v;
                        var ep = this.pts[i + 1].Point + v;
                        this.JoinTwoPoint(p.Point, rds, cep, sp, this.dirs[i - 1]);
                        this.createEdge(sp, ep);
                        cep = ep;
                    } else {
                        // The turn flips across this segment, so the outline must cross it.
                        // circle2 has the stretch from p to the segment's midpoint as its
                        // diameter, so its crossings with circle1 are where a line from the
                        // midpoint touches circle1. Example: p (0,0), next vertex (200,0) and rds
                        // 20 give v1 (50,0) and circle2 centred at (50,0) with radius 50.
                        var cep1 = this.pts[i + 1].Point;
                        var v1 = (cep1 - p.Point) / 4;
                        var len = v1.Length();
                        Circlef circle1 = new Circlef(p.Point, rds);
                        Circlef circle2 = new Circlef(p.Point + v1, len);

                        Pointf[] pts = circle2.Intersections(circle1);
                        // No crossing, or a single touch, occurs when rds is at least half the
                        // segment length (100 in the example); the corner arc then simply runs to
                        // the midpoint.
                        if (pts == null || pts.Length == 1) {
                            cep1 = p.Point + v1 * 2;
                            this.JoinTwoPoint(p.Point, rds, cep, cep1, this.dirs[i - 1]);
                            cep = cep1;
                        } else {
                            v1 = this.nvecs[i];
                            // Takes pts[0] unless it lies on the dirs[i-1] side of the segment
                            // direction, in which case pts[1] is used.
                            var p1 = v1.Position(pts[0] - p.Point) == this.dirs[i - 1] ? pts[1] : pts[0];

                            // Mirroring p1 through the midpoint gives the edge's end, so the edge
                            // passes through the midpoint and ends rds from the next vertex, on
                            // the other side.
                            var v2 = cep1 - (p1 - p.Point);

                            this.JoinTwoPoint(p.Point, rds, cep, p1, this.dirs[i - 1]);
                            this.createEdge(p1, v2);
                            cep = v2;
                        }
                    }
                }
            }
            this.EndAround(rds, cep);
            return;
        }
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public VertexF[] GetPoints() {
            // Same test as isError; otherwise the result is an array copy of the cleaned vertices.
            if (this.pts.Count < 2) {
                return null;
            }
            return this.pts.ToArray();
        }
        public bool isError => this.pts.Count < 2;

        /// <summary>
        /// Two vertices whose bulges are both 1 are taken as a full circle and bypass the corner
        /// walk.
        /// </summary>
        private bool IsCircle => this.pts.Count == 2 && this.pts[0].Bulge == 1 && this.pts[1].Bulge == 1;
        /// <summary>
        /// 得到Around后的线框
        /// </summary>
        /// <param name="w"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public GraphicsPath GetPath(float w) {
            if (this.IsCircle) {
                return this.GetCirclePath(w);
            }
            var path = new GraphicsPath();
            // When f is negative, an arc is added from its end angle with a negative sweep, so
            // each arc follows the walking direction; the angles pass through MathUtil.TODU for
            // AddArc.
            this.createArc = delegate (Arcf arc, int f) {
                float d = arc.Radius * 2;
                path.AddArc(new RectangleF((float)arc.Center.X - arc.Radius, (float)arc.Center.Y - arc.Radius, d, d),
                    MathUtil.TODU(f < 0 ? arc.EAngle : arc.SAngle),
                    MathUtil.TODU(f < 0 ? -arc.TotalAngle : arc.TotalAngle));
            };
            this.createEdge = delegate (Pointf sp, Pointf ep) {
                path.AddLine(sp, ep);
            };
            // All pieces go into one figure; an empty path, for example from fewer than two
            // points, returns null.
            path.StartFigure();
            this.MidAround(w);
            if (path.PointCount == 0) {
                return null;
            }
            return path;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private GraphicsPath GetCirclePath(float w) {
            var path = new GraphicsPath();
            w += gapDis;
            // The centre is the midpoint of the two vertices and the radius is half their
            // distance, which the ellipse enlarges by w plus gapDis.
            Vectorf v = (this.pts[1].Point - this.pts[0].Point) / 2;
            Pointf cp = this.pts[0].Point + v;
            float r = v.Length();

            this.createArc = delegate (Arcf arc, int f) {
                float d = arc.Radius * 2;
                path.AddArc(new RectangleF((float)arc.Center.X - arc.Radius, (float)arc.Center.Y - arc.Radius, d, d),
                    MathUtil.TODU(f < 0 ? arc.EAngle : arc.SAngle),
                    MathUtil.TODU(f < 0 ? -arc.TotalAngle : arc.TotalAngle));
            };
            this.createEdge = delegate (Pointf sp, Pointf ep) {
                path.AddLine(sp, ep);
            };
            path.StartFigure();
            path.AddEllipse(cp.X - r - w, cp.Y - r - w, (r + w) * 2, (r + w) * 2);
            return path;
        }
        /// <summary>
        /// 获取Around后线框的有向矩形
        /// </summary>
        /// <param name="w"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public Boundf GetBound(float w) {
            // Needs at least one point, since the box starts at pts[0] and grows with every arc
            // bound and edge end emitted. With fewer than two points only that start point
            // remains.
            Boundf box = new Boundf(this.pts[0].Point);
            this.createArc = delegate (Arcf arc, int f) {
                box.Update(arc.GetBound());
            };
            this.createEdge = delegate (Pointf sp, Pointf ep) {
                box.Add(sp);
                box.Add(ep);
            };
            if (this.IsCircle) {
                w += gapDis;
                // The two bulged spans of the circle, each widened by w plus gapDis, together
                // bound the whole circle.
                Arcf a1 = new Arcf(this.pts[0].Point, this.pts[1].Point, this.pts[0].Bulge);
                Arcf a2 = new Arcf(this.pts[1].Point, this.pts[0].Point, this.pts[1].Bulge);
                a1.Radius += w;
                a2.Radius += w;
                box.Update(a1.GetBound());
                box.Update(a2.GetBound());
                return box;
            }
            this.MidAround(w);
            return box;
        }
        /// <summary>
        /// Around之后 跟有向矩形的关系
        /// </summary>
        /// <param name="box"></param>
        /// <param name="w"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public int Intersect(Boundf box, float w) {
            // Each emitted piece, or the single circle, votes with the 0, 1 or 2 that its own
            // intersect test returns against box.
            int[] vals = new int[3];
            this.createArc = delegate (Arcf arc, int f) {
                vals[arc.Intersect(box)]++;
            };
            this.createEdge = delegate (Pointf sp, Pointf ep) {
                vals[box.Intersect(new Segment(sp, ep))]++;
            };
            if (this.IsCircle) {
                w += gapDis;
                Vectorf v = (this.pts[1].Point - this.pts[0].Point) / 2;
                Pointf cp = this.pts[0].Point + v;
                float r = v.Length();
                Circlef circle = new Circlef(cp, r + w);
                vals[circle.Intersect(box)]++;
            } else {
                this.MidAround(w);
            }

            // Returns 0 when every piece reports 0 (or when none is emitted), 1 when every piece
            // reports 1, and 2 for anything else, mixed results included.
            if (vals[1] == 0 && vals[2] == 0) {
                return 0;
            }
            if (vals[0] == 0 && vals[1] > 0 && vals[2] == 0) {
                return 1;
            }
            return 2;
        }

    }
}
