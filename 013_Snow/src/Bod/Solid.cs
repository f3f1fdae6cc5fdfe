/*
 * Stores a triangle mesh as a point array plus an index array in which each run of three indices
 * is one triangle, and supports transforming, bounding, drawing, building a cuboid and a union.
 * Union hands both solids to the nested Cut_Solid, which loads every triangle into one shared
 * SPointSet so that coincident vertices merge. Cut_Solid then cuts each solid's triangles along
 * their crossings with the other's and rebuilds a single index array from all resulting pieces of
 * both. Splitting goes through GetTriangle, which reads the overlap of two SLine segments and
 * picks a break helper by the kinds of its two ends.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;

namespace Snow.Bod
{
    public class Solid
    {
        private Point3d[] mPoints;
        /// <summary>
        /// Indices are read in runs of three into mPoints; a trailing remainder of one or two
        /// indices is never read as a triangle.
        /// </summary>
        private int[] mIndexs;

        /// <summary>
        /// 变化
        /// </summary>
        public void Transform(Matrax3d m)
        {
            // A solid with no points is left unchanged.
            if (mPoints == null)
                return;

            for (int i = 0; i < mPoints.Length; i++)
                mPoints[i] = mPoints[i].Transform(m);
        }

        /// <summary>
        /// 得到范围
        /// </summary>
        public Bound3d Bound
        {
            get
            {
                // Fewer than three indices means there is no complete triangle, so the bound falls
                // back to Bound3d.Infinity.
                if (mPoints == null || mIndexs == null || mPoints.Length == 0 || mIndexs.Length < 3)
                    return Bound3d.Infinity;

                return new Bound3d(mPoints);
            }
        }

        /// <summary>
        /// 绘制
        /// </summary>
        public void Draw(Geometry g)
        {
            // Starting i at 2 and stepping by 3 visits the triples (0,1,2), (3,4,5) and so on;
            // each is drawn as a closed three-point polyline.
            for (int i = 2; i < mIndexs.Length; i+=3)
                g.DrawPolyline(new Point3d[] { mPoints[mIndexs[i - 2]], mPoints[mIndexs[i - 1]], mPoints[mIndexs[i]] }, true);
        }

        /// <summary>
        /// 合成两个
        /// </summary>
        public static Solid Union(Solid a, Solid b)
        {
            // A new Cut_Solid is created per call because its SolidA and SolidB lists are filled
            // but never cleared.
            Cut_Solid slice = new Cut_Solid();
            
            return slice.GetSlice(a, b);
        }

        /// <summary>
        /// 长方体
        /// </summary>
        public static Solid Cuboid(double x, double y, double z)
        {
            Solid solid = new Solid();
            // Corners 0–3 form the z = 0 rectangle and 4–7 the same rectangle at height z, so
            // corner k+4 sits directly above corner k.
            solid.mPoints = new Point3d[]
            {
                new Point3d(0, 0, 0),
                new Point3d(x, 0, 0),
                new Point3d(x, y, 0),
                new Point3d(0, y, 0),
                new Point3d(0, 0, z),
                new Point3d(x, 0, z),
                new Point3d(x, y, z),
                new Point3d(0, y, z)
            };
            // Twelve triangles, two per box face: the sides y = 0, x = x, y = y and x = 0, then
            // the bottom (z = 0) and the top (z = z).
            solid.mIndexs = new int[]
            {
                0, 1, 5, 0, 5, 4,
                1, 2, 6, 1, 6, 5,
                2, 3, 7, 2, 7, 6,
                3, 0, 4, 3, 4, 7,
                3, 2, 1, 3, 1, 0,
                6, 7, 4, 6, 4, 5
            };
            return solid;
        }

        private class Cut_Solid
        {
            /// <summary>
            /// Shared by all triangles of both solids and by every point a split creates, so a
            /// location reached twice maps to one SPoint.
            /// </summary>
            SPointSet Points;
            /// <summary>
            /// Holds the triangles that get split. A slot may be replaced by the first piece of its
            /// split, with the other pieces appended.
            /// </summary>
            List<STriangle> TrisA;
            List<STriangle> TrisB;

            /// <summary>
            /// 拷贝三角面
            /// </summary>
            private STriangle Copy(STriangle t)
            {
                SPoint p1 = Points.Add(t[0].Point);
                SPoint p2 = Points.Add(t[1].Point);
                SPoint p3 = Points.Add(t[2].Point);
                if (p1.Equals(p2) || p2.Equals(p3) || p3.Equals(p1))
                    return null;

                return new STriangle(p1, p2, p3);
            }

            public Solid GetSlice(Solid sa, Solid sb)
            {
                // If the two bounds do not overlap, the result is null rather than a copy of
                // either input.
                if (sa == null || sb == null || !sa.Bound.Intersect(sb.Bound))
                    return null;

                // 新的一批新的点
                Points = new SPointSet();

                // 三角面集合
                TrisA = new List<STriangle>();
                TrisB = new List<STriangle>();

                // Each index triple of sa becomes two triangles on the same shared vertices: one
                // in TrisA to be cut, and one with the same normal in SolidA, used to cut the
                // other solid.
                for (int i = 2; i < sa.mIndexs.Length; i += 3)
                {
                    SPoint p0 = Points.Add(sa.mPoints[sa.mIndexs[i - 2]]);
                    SPoint p1 = Points.Add(sa.mPoints[sa.mIndexs[i - 1]]);
                    SPoint p2 = Points.Add(sa.mPoints[sa.mIndexs[i]]);
                    STriangle t = new STriangle(p0, p1, p2);
                    TrisA.Add(t);
                    SolidA.Add(new STriangle(p0, p1, p2, t.Normal));
                }
                for (int i = 2; i < sb.mIndexs.Length; i += 3)
                {
                    SPoint p0 = Points.Add(sb.mPoints[sb.mIndexs[i - 2]]);
                    SPoint p1 = Points.Add(sb.mPoints[sb.mIndexs[i - 1]]);
                    SPoint p2 = Points.Add(sb.mPoints[sb.mIndexs[i]]);
                    STriangle t = new STriangle(p0, p1, p2);
                    TrisB.Add(t);
                    SolidB.Add(new STriangle(p0, p1, p2, t.Normal));
                }

                // B's triangles are cut by A's first, then A's by B's. The cutters in SolidA and
                // SolidB are never modified, so pieces are only cut against original faces.
                Slice(SolidA, TrisB);
                Slice(SolidB, TrisA);

                // Marks every vertex still used by a piece with 0; vertices that no piece refers
                // to keep -1 and are dropped next.
                for (int i = 0; i < TrisA.Count; i++)
                {
                    STriangle f = TrisA[i];
                    f[0].Index = f[1].Index = f[2].Index = 0;
                }
                for (int i = 0; i < TrisB.Count; i++)
                {
                    STriangle f = TrisB[i];
                    f[0].Index = f[1].Index = f[2].Index = 0;
                }

                // After removal, Index becomes each vertex's position in the compacted list, which
                // is the value the index array below writes.
                Points.RemoveAll(p => p.Index == -1);
                for (int i = 0; i < Points.Count; i++)
                    Points[i].Index = i;

                Solid result = new Solid();
                result.mPoints = Points.ToArray();

                // A's pieces come first, then B's, at three indices per triangle; for example, 14
                // and 12 pieces give 78 entries.
                result.mIndexs = new int[(TrisA.Count + TrisB.Count) * 3];
                int index = 0;
                for (int i = 0; i < TrisA.Count; i++)
                {
                    STriangle f = TrisA[i];
                    result.mIndexs[index++] = f[0].Index;
                    result.mIndexs[index++] = f[1].Index;
                    result.mIndexs[index++] = f[2].Index;
                }
                for (int i = 0; i < TrisB.Count; i++)
                {
                    STriangle f = TrisB[i];
                    result.mIndexs[index++] = f[0].Index;
                    result.mIndexs[index++] = f[1].Index;
                    result.mIndexs[index++] = f[2].Index;
                }
                return result;
            }

            /// <summary>
            /// 切割
            /// </summary>
            private void Slice(List<STriangle> ta, List<STriangle> tb)
            {
                // Each triangle in ta is tested against the tb entries present when its pass
                // begins, because n is fixed per i. A hit replaces tb[j] with its first piece and
                // appends the rest, so newly appended pieces are only tested from the next ta
                // triangle onward.
                for (int i = 0; i < ta.Count; i++)
                {
                    for (int j = 0, n = tb.Count; j < n; j++)
                    {
                        STriangle[] fbks = Slice(ta[i], tb[j]);
                        if (fbks == null)
                            continue;

                        tb[j] = fbks[0];
                        for (int k = 1; k < fbks.Length; k++)
                            tb.Add(fbks[k]);
                    }
                }
            }

            /// <summary>
            /// Returns null when there is nothing to split: the bounds miss, Intersect finds no
            /// shared segment, or L1.GetStrong() is below 2.
            /// </summary>
            private STriangle[] Slice(STriangle ta, STriangle tb)
            {
                if (!ta.Bound.Intersect(tb.Bound))
                    return null;

                SLine L1, L2;
                if (!ta.Intersect(tb, out L1, out L2))
                    return null;

                if (L1.GetStrong() < 2 || L1.GetStrong() == 0)
                    return null;

                return GetTriangle(ta, tb, L1, L2);
            }

            private STriangle[] GetTriangle(STriangle ta, STriangle tb, SLine La, SLine Lb)
            {
                double dis;
                Point3d pt;
                SPointType type;
                // The cut is the overlap of the two segments: it starts at the larger StartDist
                // and ends at the smaller EndDist. An end taken from Lb keeps Lb's type there,
                // while an end taken from La lies inside Lb's span and gets Lb.MiddleType. For
                // example, a start of 1.0 on Lb and 1.5 on La places the start at La.StartPos with
                // Lb.MiddleType.
                if (Lb.StartDist >= La.StartDist)
                {
                    dis = Lb.StartDist;
                    type = Lb.StartType;
                    pt = Lb.StartPos;
                }
                else
                {
                    dis = La.StartDist;
                    type = Lb.MiddleType;
                    pt = La.StartPos;
                }

                double dis1;
                Point3d pt1;
                SPointType type1;
                if (Lb.EndDist <= La.EndDist)
                {
                    dis1 = Lb.EndDist;
                    type1 = Lb.EndType;
                    pt1 = Lb.EndPos;
                }
                else
                {
                    dis1 = La.EndDist;
                    type1 = Lb.MiddleType;
                    pt1 = La.EndPos;
                }

                SPointType middleType = La.MiddleType;

                // Dispatches on the two end kinds of the cut: two POINT ends leave tb whole, one
                // new point splits it into two or three, and two new points split it into three,
                // four or five.
                if (type == SPointType.POINT && type1 == SPointType.POINT)
                    return null;

                if (type == SPointType.POINT && type1 == SPointType.EDGE)
                    return breakFaceInTwo(tb, pt1, Lb.EndPoint);

                if (type == SPointType.EDGE && type1 == SPointType.POINT)
                    return breakFaceInTwo(tb, pt, Lb.StartPoint);

                if (type == SPointType.POINT && type1 == SPointType.FACE)
                    return breakFaceInThree(tb, pt1, Lb.StartPoint);

                if (type == SPointType.FACE && type1 == SPointType.POINT)
                    return breakFaceInThree(tb, pt, Lb.EndPoint);

                if (type == SPointType.EDGE && type1 == SPointType.EDGE)
                    return breakFaceInThree(tb, pt, pt1, Lb.StartPoint, Lb.EndPoint);

                if (type == SPointType.EDGE && type1 == SPointType.FACE)
                    return breakFaceInFour(tb, pt, pt1, Lb.StartPoint);

                if (type == SPointType.FACE && type1 == SPointType.EDGE)
                    return breakFaceInFour(tb, pt1, pt, Lb.EndPoint);

                if (type == SPointType.FACE && type1 == SPointType.FACE)
                {
                    // Both ends are new points. The code picks the vertex of tb whose direction
                    // from pt1 lines up best with the cut, using the largest absolute dot product
                    // of unit vectors; linedPoint is 1-based.
                    Vector3d dir = (pt - pt1).Normal();

                    double dot1 = Math.Abs(dir * (pt1 - tb[0].Point).Normal());
                    double dot2 = Math.Abs(dir * (pt1 - tb[1].Point).Normal());
                    double dot3 = Math.Abs(dir * (pt1 - tb[2].Point).Normal());

                    int linedPoint;
                    Point3d newPt;

                    if (dot1 > dot2 && dot1 > dot3)
                    { linedPoint = 1; newPt = tb[0].Point; }
                    else if (dot2 > dot3 && dot2 > dot1)
                    { linedPoint = 2; newPt = tb[1].Point; }
                    else
                    { linedPoint = 3; newPt = tb[2].Point; }

                    // The end farther from the chosen vertex is passed first, so np2 in
                    // breakFaceInFive is the end nearer that vertex. For example, distances of 5
                    // from pt and 3 from pt1 send pt first.
                    Vector3d ppdir = (newPt - pt);

                    if (ppdir.Length() > (newPt - pt1).Length())
                        return breakFaceInFive(tb, pt, pt1, linedPoint);
                    return breakFaceInFive(tb, pt1, pt, linedPoint);
                }
                return null;
            }

            /// <summary>
            /// Splits face with a cut from np to the corner opposite endPoint's edge. With endPoint
            /// = face[0], the pieces (face[0], np, face[2]) and (np, face[1], face[2]) fit together
            /// when np lies on edge face[0]–face[1]. Every piece keeps the parent's vertex order
            /// and normal.
            /// </summary>
            private STriangle[] breakFaceInTwo(STriangle face, Point3d newPoint, SPoint endPoint)
            {
                SPoint np = Points.Add(newPoint);

                STriangle[] tris = new STriangle[2];

                if (endPoint.Equals(face[0]))
                {
                    tris[0] = new STriangle(face[0], np, face[2], face.Normal);
                    tris[1] = new STriangle(np, face[1], face[2], face.Normal);
                }
                else if (endPoint.Equals(face[1]))
                {
                    tris[0] = new STriangle(face[1], np, face[0], face.Normal);
                    tris[1] = new STriangle(np, face[2], face[0], face.Normal);
                }
                else
                {
                    tris[0] = new STriangle(face[2], np, face[1], face.Normal);
                    tris[1] = new STriangle(np, face[0], face[1], face.Normal);
                }

                return tris;
            }

            /// <summary>
            /// Fans from np to the three edges, starting with the edge that begins at endPoint; the
            /// pieces cover face when np lies inside it.
            /// </summary>
            private STriangle[] breakFaceInThree(STriangle face, Point3d newPoint, SPoint endPoint)
            {
                SPoint np = Points.Add(newPoint);
                STriangle[] tris = new STriangle[3];
                if (endPoint.Equals(face[0]))
                {
                    tris[0] = new STriangle(face[0], face[1], np, face.Normal);
                    tris[1] = new STriangle(face[1], face[2], np, face.Normal);
                    tris[2] = new STriangle(face[2], face[0], np, face.Normal);
                }
                else if (endPoint.Equals(face[1]))
                {
                    tris[0] = new STriangle(face[1], face[2], np, face.Normal);
                    tris[1] = new STriangle(face[2], face[0], np, face.Normal);
                    tris[2] = new STriangle(face[0], face[1], np, face.Normal);
                }
                else
                {
                    tris[0] = new STriangle(face[2], face[0], np, face.Normal);
                    tris[1] = new STriangle(face[0], face[1], np, face.Normal);
                    tris[2] = new STriangle(face[1], face[2], np, face.Normal);
                }
                return tris;
            }

            /// <summary>
            /// The start/end pair decides which edge each new point sits on. For face[0]→face[1],
            /// the pieces fit with np1 on edge face[0]–face[1] and np2 on edge face[1]–face[2]; the
            /// swapped pair swaps np1 and np2. Any pair not matched above falls to the last branch.
            /// </summary>
            private STriangle[] breakFaceInThree(STriangle face, Point3d newPoint1, Point3d newPoint2, SPoint startPoint, SPoint endPoint)
            {
                STriangle[] tris = new STriangle[3];
                SPoint np1 = Points.Add(newPoint1);
                SPoint np2 = Points.Add(newPoint2);
                if (startPoint.Equals(face[0]) && endPoint.Equals(face[1]))
                {
                    tris[0] = new STriangle(face[0], np1, np2, face.Normal);
                    tris[1] = new STriangle(face[0], np2, face[2], face.Normal);
                    tris[2] = new STriangle(np1, face[1], np2, face.Normal);
                }
                else if (startPoint.Equals(face[1]) && endPoint.Equals(face[0]))
                {
                    tris[0] = new STriangle(face[0], np2, np1, face.Normal);
                    tris[1] = new STriangle(face[0], np1, face[2], face.Normal);
                    tris[2] = new STriangle(np2, face[1], np1, face.Normal);
                }
                else if (startPoint.Equals(face[1]) && endPoint.Equals(face[2]))
                {
                    tris[0] = new STriangle(face[1], np1, np2, face.Normal);
                    tris[1] = new STriangle(face[1], np2, face[0], face.Normal);
                    tris[2] = new STriangle(np1, face[2], np2, face.Normal);
                }
                else if (startPoint.Equals(face[2]) && endPoint.Equals(face[1]))
                {
                    tris[0] = new STriangle(face[1], np2, np1, face.Normal);
                    tris[1] = new STriangle(face[1], np1, face[0], face.Normal);
                    tris[2] = new STriangle(np2, face[2], np1, face.Normal);
                }
                else if (startPoint.Equals(face[2]) && endPoint.Equals(face[0]))
                {
                    tris[0] = new STriangle(face[2], np1, np2, face.Normal);
                    tris[1] = new STriangle(face[2], np2, face[1], face.Normal);
                    tris[2] = new STriangle(np1, face[0], np2, face.Normal);
                }
                else
                {
                    tris[0] = new STriangle(face[2], np2, np1, face.Normal);
                    tris[1] = new STriangle(face[2], np1, face[1], face.Normal);
                    tris[2] = new STriangle(np2, face[0], np1, face.Normal);
                }
                return tris;
            }

            /// <summary>
            /// np1 lies on the edge leaving endPoint and np2 inside the face; the four pieces fan
            /// around np2. For endPoint = face[0], these are (face[0], np1, np2), (np1, face[1],
            /// np2), then the two remaining edges each joined to np2.
            /// </summary>
            private STriangle[] breakFaceInFour(STriangle face, Point3d newPoint1, Point3d newPoint2, SPoint endPoint)
            {
                STriangle[] tris = new STriangle[4];
                SPoint np1 = Points.Add(newPoint1);
                SPoint np2 = Points.Add(newPoint2);
                if (endPoint.Equals(face[0]))
                {
                    tris[0] = new STriangle(face[0], np1, np2, face.Normal);
                    tris[1] = new STriangle(np1, face[1], np2, face.Normal);
                    tris[2] = new STriangle(face[1], face[2], np2, face.Normal);
                    tris[3] = new STriangle(face[2], face[0], np2, face.Normal);
                }
                else if (endPoint.Equals(face[1]))
                {
                    tris[0] = new STriangle(face[1], np1, np2, face.Normal);
                    tris[1] = new STriangle(np1, face[2], np2, face.Normal);
                    tris[2] = new STriangle(face[2], face[0], np2, face.Normal);
                    tris[3] = new STriangle(face[0], face[1], np2, face.Normal);
                }
                else
                {
                    tris[0] = new STriangle(face[2], np1, np2, face.Normal);
                    tris[1] = new STriangle(np1, face[0], np2, face.Normal);
                    tris[2] = new STriangle(face[0], face[1], np2, face.Normal);
                    tris[3] = new STriangle(face[1], face[2], np2, face.Normal);
                }
                return tris;
            }

            /// <summary>
            /// Both new points lie inside face, and linedPoint (1–3) names the vertex best aligned
            /// with the cut, with np2 the end nearer it. The five pieces join the other two
            /// vertices to np1 and np2, then close around the chosen vertex through np2.
            /// </summary>
            private STriangle[] breakFaceInFive(STriangle face, Point3d newPoint1, Point3d newPoint2, int linedPoint)
            {
                SPoint np1 = Points.Add(newPoint1);
                SPoint np2 = Points.Add(newPoint2);
                STriangle[] tris = new STriangle[5];

                if (linedPoint == 1)
                {
                    tris[0] = new STriangle(face[1], face[2], np1, face.Normal);
                    tris[1] = new STriangle(face[1], np1, np2, face.Normal);
                    tris[2] = new STriangle(face[2], np2, np1, face.Normal);
                    tris[3] = new STriangle(face[1], np2, face[0], face.Normal);
                    tris[4] = new STriangle(face[2], face[0], np2, face.Normal);
                }
                else if (linedPoint == 2)
                {
                    tris[0] = new STriangle(face[2], face[0], np1, face.Normal);
                    tris[1] = new STriangle(face[2], np1, np2, face.Normal);
                    tris[2] = new STriangle(face[0], np2, np1, face.Normal);
                    tris[3] = new STriangle(face[2], np2, face[1], face.Normal);
                    tris[4] = new STriangle(face[0], face[1], np2, face.Normal);
                }
                else
                {
                    tris[0] = new STriangle(face[0], face[1], np1, face.Normal);
                    tris[1] = new STriangle(face[0], np1, np2, face.Normal);
                    tris[2] = new STriangle(face[1], np2, np1, face.Normal);
                    tris[3] = new STriangle(face[0], np2, face[2], face.Normal);
                    tris[4] = new STriangle(face[1], face[2], np2, face.Normal);
                }
                return tris;
            }

            /// <summary>
            /// Cutter copies of each solid's original triangles, filled in GetSlice; these lists
            /// are initialized only here.
            /// </summary>
            List<STriangle> SolidA = new List<STriangle>();
            List<STriangle> SolidB = new List<STriangle>();

            private void Remove(List<STriangle> fs, List<STriangle> ts, int f)
            { }

            private bool DitFace(STriangle f, Point3d pt)
            {
                Bound2d bound = new Bound2d(f[0].Point.To2d(), f[1].Point.To2d(), f[2].Point.To2d());

                return !bound.Contain(pt.To2d()) && false;
            }
        }
    }
}
