/*
 * Keeps a 2D polyline as an ordered list of PolyPoint vertices plus a width and a closed flag.
 * Each vertex carries a C value: when it is nonzero, Explode and Lately treat the segment starting
 * at that vertex as an arc. Constructors and AddPoint fill the list, and Draw, grips, file I/O,
 * Transform and Explode all walk that same list. The closed flag decides whether the last vertex
 * links back to the first. ReadFiele expects exactly the field order WriteFiele emits after the
 * base entity data.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Snow
{
    [Obsolete("改用 AcPolyline2D")]
    public class DbPolyline : Entity, IPolyline2D
    {
        /// <summary>
        /// Vertices in drawing order. Segment i runs from PTS[i] to PTS[i+1], or from the last
        /// vertex back to PTS[0] for the closing segment.
        /// </summary>
        private List<PolyPoint> PTS;
        private double width;
        private bool colsed;

        /// <summary>
        /// Copies the given list into a new List, so later adds or removes on ps do not reach this
        /// entity.
        /// </summary>
        public DbPolyline(IList<PolyPoint> ps, double w, bool cols)
        {
            PTS = new List<PolyPoint>(ps);
            width = w;
            colsed = cols;
        }

        /// <summary>
        /// Reads ps as flat x,y pairs: each step pairs ps[i-1] with ps[i], so {0,0,10,0,10,5} gives
        /// three vertices. A trailing odd value is ignored.
        /// </summary>
        public DbPolyline(double[] ps, double w, bool cols)
        {
            PTS = new List<PolyPoint>();
            for (int i = 1; i < ps.Length; i += 2)
            {
                Grand.Point2d pt = new Grand.Point2d(ps[i - 1], ps[i]);
                AddPoint(pt);
            }
            width = w;
            colsed = cols;
        }

        public DbPolyline(IList<Grand.Point2d> ps, double w, bool cols)
        {
            PTS = new List<PolyPoint>();
            width = w;
            colsed = cols;
            for (int i = 0; i < ps.Count; i++)
            {
                AddPoint(ps[i]);
            }
        }

        public DbPolyline()
        {
            PTS = new List<PolyPoint>();
            width = 0d;
            colsed = false;
        }

        public void AddPoint(PolyPoint pt)
        {
            PTS.Add(pt);
        }

        public void AddPoint(Grand.Point2d pt)
        {
            PTS.Add(new PolyPoint(pt));
        }

        public override void Draw(Geometry e)
        {
            e.DrawPolyline(PTS, width, colsed);
        }

        /// <summary>
        /// Each grip's data is the vertex index, which MoveGripPoints casts back to find the vertex
        /// to move.
        /// </summary>
        public override void GetGripPoints(List<Grip> grips)
        {
            if (PTS != null && PTS.Count != 0)
            {
                for (int i = 0; i < PTS.Count; i++)
                {
                    grips.Add(new Grip(this, PTS[i].To3d(), i));
                }
            }
        }

        public override void MoveGripPoints(Grip g, Grand.Vector3d offset)
        {
            // The vertex is read into a local, edited and written back, so only X and Y change and
            // its C value is kept.
            int index = (int)g.Data;
            PolyPoint pp = PTS[index];
            Grand.Point2d moved = pp.Point() + offset;
            pp.X = moved.X;
            pp.Y = moved.Y;
            PTS[index] = pp;
        }

        /// <summary>
        /// Layout after the base data is width, closed flag, vertex count, then each vertex's point
        /// followed by its C. A null or empty list writes count 0, so ReadFiele rebuilds an empty
        /// list.
        /// </summary>
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteDouble(width);
            f.WriteBool(colsed);
            if (PTS == null || PTS.Count == 0)
            {
                f.WriteInt32(0);
                return;
            }
            f.WriteInt32(PTS.Count);
            foreach (PolyPoint pp in PTS)
            {
                f.WritePoint2d(pp.Point());
                f.WriteDouble(pp.C);
            }
        }

        /// <summary>
        /// Must read in exactly the order WriteFiele writes. The vertex list is rebuilt from
        /// scratch rather than merged.
        /// </summary>
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            width = f.ReadDouble();
            colsed = f.ReadBool();
            int count = f.ReadInt32();
            PTS = new List<PolyPoint>();
            for (int i = 0; i < count; i++)
            {
                PolyPoint pp = new PolyPoint(f.ReadPoint2d());
                pp.C = f.ReadDouble();
                PTS.Add(pp);
            }
        }

        /// <summary>
        /// Moves every vertex through the matrix and scales width by m.Zoom(). The C values are
        /// left as stored.
        /// </summary>
        public override void Transform(Grand.Matrax3d m)
        {
            for (int i = 0; i < PTS.Count; i++)
            {
                PolyPoint pp = PTS[i];
                Grand.Point2d pt = pp.Point().Transform(m);
                pp.X = pt.X;
                pp.Y = pt.Y;
                PTS[i] = pp;
            }
            width *= m.Zoom();
        }

        /// <summary>
        /// Adds one DbArc or DbLine per segment, each copying this entity's layer and color.
        /// Returns false with fewer than two vertices, otherwise true even if every segment was
        /// skipped.
        /// </summary>
        public override bool Explode(List<Entity> es)
        {
            if (PTS.Count < 2)
            {
                return false;
            }
            PolyPoint prev = PTS[0];
            PolyPoint cur;
            // i runs one past the last vertex, so a closed polyline also emits the segment from
            // the last vertex back to PTS[0], while an open one stops there.
            for (int i = 1; i <= PTS.Count; i++)
            {
                if (i == PTS.Count)
                {
                    if (!colsed)
                    {
                        break;
                    }
                    cur = PTS[0];
                }
                else
                {
                    cur = PTS[i];
                }
                // Segments whose ends differ by at most 1 in both X and Y are skipped. For
                // example, (0,0) to (0.5,0.8) adds nothing, while (0,0) to (2,0) adds a line.
                if (Math.Abs(prev.X - cur.X) > 1d || Math.Abs(prev.Y - cur.Y) > 1d)
                {
                    // A C whose magnitude exceeds 0.00873 yields an arc built from the two end
                    // points and prev.C. Anything smaller yields a straight DbLine.
                    if (Math.Abs(prev.C) > 0.00873)
                    {
                        Entity arc = DbArc.Creator(prev.Point(), cur.Point(), prev.C);
                        arc.Layer = Layer;
                        arc.Color = Color;
                        es.Add(arc);
                    }
                    else
                    {
                        es.Add(new DbLine(prev.Point().To3d(), cur.Point().To3d()) { Layer = Layer, Color = Color });
                    }
                }
                // prev advances even when a segment was skipped, so the next segment always starts
                // at the current vertex.
                prev = cur;
            }
            return true;
        }

        /// <summary>
        /// Builds a Polygon from the vertex points only, ignoring C and the closed flag. Each
        /// resulting outline is wrapped as a closed polyline of width 1. Returns null when the
        /// offset gives no outline.
        /// </summary>
        public DbPolyline[] Offset(double v)
        {
            Polygon polygon = new Polygon();
            for (int i = 0; i < PTS.Count; i++)
            {
                polygon.AddPoint(PTS[i].Point());
            }
            PolygonList list = polygon.Offset(v);
            if (list == null || list.Count == 0)
            {
                return null;
            }
            DbPolyline[] result = new DbPolyline[list.Count];
            for (int i = 0; i < list.Count; i++)
            {
                result[i] = new DbPolyline((IList<Grand.Point2d>)list[i].ToArray(), 1d, true);
            }
            return result;
        }

        public PolyPoint GetVertex(int i)
        {
            return PTS[i];
        }

        public void SetVertex(int i, PolyPoint pt)
        {
            PTS[i] = pt;
        }

        /// <summary>
        /// The index wraps through SetIndex, so -1 reaches the last vertex and Count reaches the
        /// first. On an empty polyline the list access throws ArgumentOutOfRangeException.
        /// </summary>
        public Grand.Point2d this[int i]
        {
            get
            {
                SetIndex(ref i);
                return PTS[i].Point();
            }
            set
            {
                SetIndex(ref i);
                PolyPoint pp = PTS[i];
                pp.X = value.X;
                pp.Y = value.Y;
                PTS[i] = pp;
            }
        }

        /// <summary>
        /// Wraps index into 0..Count-1 by repeatedly adding or subtracting Count. With Count 4, -1
        /// becomes 3 and 9 becomes 1. With Count 0 the index is left unchanged.
        /// </summary>
        private void SetIndex(ref int index)
        {
            if (Count == 0)
            {
                return;
            }
            while (index < 0)
            {
                index += Count;
            }
            while (index >= Count)
            {
                index -= Count;
            }
        }

        public void AddVertex(PolyPoint pt, int i)
        {
            PTS.Insert(i, pt);
        }

        public void AddVertex(PolyPoint pt)
        {
            PTS.Add(pt);
        }

        /// <summary>
        /// Reverses vertex order while keeping each segment's shape. The C of the segment starting
        /// at vertex i-1 moves, negated, to vertex i, because after reversal that segment starts at
        /// the old vertex i and runs the other way. The last vertex's C, which belongs to the
        /// closing segment, goes negated to vertex 0. For example, C values {a,b,c} become
        /// {-c,-a,-b} and, after the list reverse, {-b,-a,-c}. An empty list throws on the first
        /// line.
        /// </summary>
        public void Reversal()
        {
            double lastBulge = PTS[PTS.Count - 1].C;
            PolyPoint pp;
            for (int i = PTS.Count - 1; i > 0; i--)
            {
                pp = PTS[i];
                pp.C = -PTS[i - 1].C;
                PTS[i] = pp;
            }
            pp = PTS[0];
            pp.C = -lastBulge;
            PTS[0] = pp;
            PTS.Reverse();
        }

        /// <summary>
        /// Walks interior vertices from the end backwards, so RemoveAt(i) never shifts an index
        /// still to be visited. A vertex is dropped when both segments touching it have C 0 and the
        /// dot product of their unit directions exceeds 0.9998, meaning they keep nearly the same
        /// heading. The first and last vertices are never removed.
        /// </summary>
        public void Collinear()
        {
            for (int i = PTS.Count - 2; i > 0; i--)
            {
                if (PTS[i].C == 0d && PTS[i - 1].C == 0d)
                {
                    Grand.Point2d cur = PTS[i].Point();
                    Grand.Vector2d next = (PTS[i + 1].Point() - cur).Normal();
                    Grand.Point2d before = PTS[i - 1].Point();
                    Grand.Vector2d prev = (PTS[i].Point() - before).Normal();
                    if (next * prev > 0.9998)
                    {
                        PTS.RemoveAt(i);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the point on the polyline nearest pt, comparing squared distances segment by
        /// segment, and sets k to the start-vertex index of the winning segment. A segment is
        /// treated as an arc when its C is nonzero and Arc2d.CreatorArc returns a value, otherwise
        /// as a straight segment. An open polyline checks Count-1 segments, a closed one also the
        /// closing segment. With no segments, k is untouched and default(Point2d) is returned.
        /// </summary>
        public Grand.Point2d Lately(Grand.Point2d pt, ref int k)
        {
            double minDist = 0d;
            Grand.Point2d result = default(Grand.Point2d);
            int segments = colsed ? PTS.Count : PTS.Count - 1;
            for (int i = 0; i < segments; i++)
            {
                PolyPoint p0 = PTS[i];
                PolyPoint p1 = i != PTS.Count - 1 ? PTS[i + 1] : PTS[0];
                Grand.Point2d near;
                if (p0.C == 0d)
                {
                    near = new Grand.SegmentLine2d(p0.Point(), p1.Point()).DistLatelyPoint(pt);
                }
                else
                {
                    var arc = Grand.Arc2d.CreatorArc(p0.Point(), p1.Point(), p0.C);
                    if (arc != null)
                    {
                        near = arc.Value.DistLatelyPoint(pt);
                    }
                    else
                    {
                        near = new Grand.SegmentLine2d(p0.Point(), p1.Point()).DistLatelyPoint(pt);
                    }
                }
                double dist = (near - pt).LengthSqrd();
                // i == 0 seeds the minimum from the first segment, since minDist starts at 0 and
                // would otherwise never be beaten.
                if (i == 0 || dist < minDist)
                {
                    minDist = dist;
                    result = near;
                    k = i;
                }
            }
            return result;
        }

        public Grand.Point2d Lately(Grand.Point2d pt)
        {
            int k = 0;
            return Lately(pt, ref k);
        }

        /// <summary>
        /// Returns null, not an empty array, when there are no vertices.
        /// </summary>
        public Grand.Point2d[] GetPoints()
        {
            if (PTS.Count == 0)
            {
                return null;
            }
            Grand.Point2d[] points = new Grand.Point2d[PTS.Count];
            for (int i = 0; i < PTS.Count; i++)
            {
                points[i] = PTS[i].To2d();
            }
            return points;
        }

        [Category("多段线")]
        [DisplayName("顶点数量")]
        public int Count
        {
            get { return PTS.Count; }
        }

        [Browsable(false)]
        public int PointCount
        {
            get { return PTS.Count; }
        }

        public Grand.Point2d Point(int i)
        {
            return PTS[i].To2d();
        }

        public PolyPoint P_Point(int i)
        {
            return PTS[i];
        }

        public void SetPoint(int i, Grand.Point2d pt)
        {
            PolyPoint pp = PTS[i];
            pp.X = pt.X;
            pp.Y = pt.Y;
            PTS[i] = pp;
        }

        public void RemoveAt(int i)
        {
            PTS.RemoveAt(i);
        }

        /// <summary>
        /// Returns the straight segment starting at vertex i. The last index gives the segment back
        /// to PTS[0] whatever the closed flag, and C is ignored.
        /// </summary>
        public Grand.SegmentLine2d Line(int i)
        {
            if (i == PTS.Count - 1)
            {
                return new Grand.SegmentLine2d(PTS[PTS.Count - 1].To2d(), PTS[0].To2d());
            }
            return new Grand.SegmentLine2d(PTS[i].To2d(), PTS[i + 1].To2d());
        }

        [DisplayName("闭合")]
        [Category("多段线")]
        public bool Colsed
        {
            get { return colsed; }
            set { colsed = value; }
        }

        [Browsable(false)]
        public double LineWidth
        {
            get { return width; }
            // Stores the absolute value, raised to 1 when it is below 1: -0.5 becomes 1 and -3
            // becomes 3. Constructors and ReadFiele do not go through this rule.
            set { width = 1d > Math.Abs(value) ? 1d : Math.Abs(value); }
        }

        [DisplayName("线宽")]
        [Category("多段线")]
        [EntityAttribute(Matching = true)]
        public double Width
        {
            get { return width; }
            set { width = 1d > Math.Abs(value) ? 1d : Math.Abs(value); }
        }

        /// <summary>
        /// Out-of-range indexes are silently ignored here, whereas SetBulge wraps the index
        /// instead.
        /// </summary>
        public void SetTudu(int i, double v)
        {
            if (i >= 0 && i < PTS.Count)
            {
                PolyPoint pp = PTS[i];
                pp.C = v;
                PTS[i] = pp;
            }
        }

        public double GetBulge(int index)
        {
            SetIndex(ref index);
            return PTS[index].C;
        }

        public void SetBulge(int index, double value)
        {
            SetIndex(ref index);
            PolyPoint pp = PTS[index];
            pp.C = value;
            PTS[index] = pp;
        }
    }
}
