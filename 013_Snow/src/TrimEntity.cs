/*
 * Trims line segments against boundary objects. The command asks once for boundaries, which may be
 * segments or polylines; if none are chosen, each pick searches its own surroundings for them.
 * Every picked segment collects its crossings with the boundaries as points sorted along the
 * segment. The spans between those points that the pick box touches are then dropped, and the
 * remaining spans become new segments. The picked entities are replaced by the results only when
 * something was cut.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;

namespace Snow
{
    /// <summary>
    /// 修剪线段
    /// </summary>
    static class TrimEntity
    {
        internal static void Trim(Editor t)
        {
            Entity[] be = null;
            // A non-OK status leaves be null, which puts every later pick into search mode.
            PromptEntitySResult ps = t.SelectEntityS("选择对象", e => e is ISegment2D||e is IPolyline2D);
            if (ps.Status == PromptStatus.OK) be = ps.Value;

           
           while(true)
           {


            PromptEntitySResult es = t.PickEntityS("选择要修剪的对象", e => e is ISegment2D);
            // Picks repeat until one returns a status other than OK.
            if (es.Status != PromptStatus.OK) return;
               
            bool is_free = be==null;
            if (is_free)
            { //点一下 没有选择修剪对象
                //从点击范围找可以作为修剪对象。
                Bound2d b = Entity.GetListBoundingBox(es.Value);
                // A pick region narrower than 100 on either axis is widened by 500 on both sides
                // of that axis: a box 20 wide becomes 1020 wide, so nearby boundaries fall inside
                // the search.
                if (b.Width < 100)
                {
                    b.X1 = b.X1 - 500;
                    b.X2 = b.X2 + 500;
                }
                if (b.Height < 100)
                {
                    b.Y1 = b.Y1 - 500;
                    b.Y2 = b.Y2 + 500;
                }
                List<Entity> ls = t.FindEntityAll(new Point3d(b.X1, b.Y1, 0), new Point3d(b.X2,b.Y2, 0),false, e => e is ISegment2D||e is IPolyline2D);
                if (ls.Count > 0) be = ls.ToArray();
            }
            if (be != null)
            {
                t.StartRecord();
                // es.Bound is the pick box, and only spans it touches are removed. The record is
                // opened even when Compute returns null.
                List<Entity> ea = Compute(es.Value,be,es.Bound);
                if (ea != null)
                { t.Remove(es.Value); t.AddEntitys(ea); }
                t.EndRecord();
            }
            // Boundaries found by search are dropped after each pick, so the next pick searches
            // again.
            if (is_free) be = null;
           }
        }

        private static List<Entity> Compute(Entity[] ses, Entity[] yes,Bound2d box)
        {

            EntityO[] EOs = new EntityO[ses.Length];

            // Crossings for every pick are collected before any trimming, so each Trim works from
            // the original geometry.
            for (int i = 0; i < ses.Length; i++)
            {
                if (ses[i] is ISegment2D)
                    EOs[i] = new EntityL(ses[i]);
                else
                    EOs[i] = new EntityP(ses[i]);
                EOs[i].Intersect(yes);
            }

            List<Entity> Rs = new List<Entity>();
            bool cut = false;

            for (int i = 0; i < ses.Length; i++)
            {
                Entity[] item = EOs[i].Trim(box);
                // Uncut picks are copied into the result because the caller removes every picked
                // entity whenever anything was cut.
                if (item != null) { Rs.AddRange(item); cut = true; }
                else Rs.Add(ses[i].Copy());
            }
            // Null means nothing was cut, and the picked objects are then left in place.
            if (!cut) return null;
            return Rs;
        }

        /// <summary>
        /// Base wrapper contract: Intersect fills PointS, and Trim returns replacement entities or
        /// null when nothing is cut; the base versions add no points and return null.
        /// </summary>
        private class EntityO
        {
            protected Entity E;
            //交叉的点
            protected List<Point3d> PointS;

            public EntityO(Entity e)
            {
                E = e;
                PointS = new List<Point3d>();
            }
            //组合交叉点
            public virtual void Intersect(Entity[] yes)
            {
 

            }
            //根据交叉点修剪图元
            public virtual Entity[] Trim( Bound2d box)
            {
                return null;
            }
        }

        private class EntityL : EntityO
        {
            private Line2d Line;

            public EntityL(Entity e)
                : base(e)
            {
                ISegment2D l = e as ISegment2D;
                Line = new Line2d(l.Start, l.End);
                // The endpoints are entered first, and the crossings are then sorted among them by
                // their position along the line.
                Add(new Point2d[] { l.Start, l.End });
            }

            public override void Intersect(Entity[] yes)
            {
               
                foreach (var item in yes)
                {
                    // A picked segment that is also among the boundaries is skipped.
                    if (item.Equals(E)) continue;

                    if (item is ISegment2D)
                        IntersectL(item as ISegment2D);
                    else
                        IntersectP(item as IPolyline2D);
                }
            }

            private void Add(Point2d[] ps)
            {
                double z;
                foreach (Point2d item in ps)
                {
                    // The scalar product of Line.Vector with the offset from Line.Point gives the
                    // position along the line, stored in Z for sorting.
                    z = Line.Vector * (item - Line.Point);
                    Add(new Point3d(item.X, item.Y, z));
                }
            }

            private void Add(Point3d pt)
            {
                for (int i = 0; i < PointS.Count; i++)
                {
                    Point3d p = PointS[i];
                    // A point within 1 of an existing position is dropped, and any other point
                    // goes before the first larger Z: with 0 and 100 present, 50 goes between
                    // them, and a later 50.5 is ignored.
                    if (Math.Abs(p.Z - pt.Z) < 1) return;
                    if (pt.Z < p.Z)
                    {
                        PointS.Insert(i, pt);
                        return;
                    }
                }
                PointS.Add(pt);
            }

            private void IntersectL(ISegment2D k)
            {
                
                IntersectL(new SegmentLine2d(k.Start, k.End));
            }

            private void IntersectL(Linear2d L2)
            {
                ISegment2D l = E as ISegment2D;
                SegmentLine2d L1 = new SegmentLine2d(l.Start, l.End);
                Point2d[] its = L1.IntersectPoint(L2);
                if (its != null) Add(its);
            }

            private void IntersectP(IPolyline2D p)
            {
                // A closed polyline starts at 0 so the span from the last vertex back to the first
                // is included; an open polyline starts at 1.
                int index = p.Colsed ? 0 : 1;
       
                for (int i = index; i < p.Count; i++)
                {
                    int j = i == 0 ? p.Count - 1 : i - 1;
               
                    // The bulge at the span's first vertex j decides its shape: zero gives a
                    // straight segment, and any other value gives an arc from CreatorArc, which is
                    // skipped when null.
                    if (p.GetBulge(j) == 0)
                    {
                        IntersectL(new SegmentLine2d(p[j], p[i]));
                    }
                    else
                    {
                        Arc2d? pa = Arc2d.CreatorArc(p[j], p[i], p.GetBulge(j));
                        if (pa != null) IntersectL(pa.Value);
                    }
                }
            }

            public override Entity[] Trim(Bound2d box)
            {
                // Fewer than three points means no crossing between the ends, so nothing is cut.
                if (PointS.Count < 3) return null;
                int _x = PointS.Count - 1;
                // xx marks each span between neighbouring points that the pick box touches, and _x
                // counts the untouched spans.
                bool[] xx = new bool[PointS.Count - 1];
                for (int i = 1; i < PointS.Count; i++)
                {
                    Point3d p = PointS[i - 1];
                    bool b = box.Intersect(p.To2d(),PointS[i].To2d());
                    xx[i-1] = b;
                    if (b) _x--;
                }
                if (_x==PointS.Count - 1) return null;
                // When every span is touched, the copy starts at the second point and, with four
                // or more points, ends at the next-to-last one. With points 0, 50, 100, only Start
                // moves, to 50.
                if (_x == 0)//1个范围被修剪
                {
                    Entity n1 = E.Copy();
                    ISegment2D nl = n1 as ISegment2D;
                    if (PointS.Count == 3)
                        nl.Start = PointS[1].To2d();
                    else
                    {
                        nl.Start = PointS[1].To2d();
                        nl.End = PointS[PointS.Count - 2].To2d();
                    }
                    return new Entity[] { n1 };
                }

                List<Entity> ens = new List<Entity>();
                Entity en = null;
                // Consecutive untouched spans grow one piece, and a touched span closes it at that
                // span's first point. With points 0, 30, 70, 100 and only 30–70 touched, the
                // pieces are 0–30 and 70–100.
                for (int i = 0; i < xx.Length; i++)
                {
                    if (!xx[i])
                    {
                        if (en != null)
                        {
                            (en as ISegment2D).End = PointS[i + 1].To2d();
                        }
                        else
                        {
                            en = E.Copy();
                            (en as ISegment2D).Start = PointS[i].To2d();
                        }
                    }
                    else
                    {
                        if (en != null)
                        {
                            (en as ISegment2D).End = PointS[i].To2d();
                            ens.Add(en);
                            en = null;
                        }
                    }
                }
                if (en != null) { ens.Add(en); en = null; }
                if (ens.Count == 0) return null;
                return ens.ToArray();
            }

           
        }


        private class EntityP : EntityO
        {
            public EntityP(Entity e)
                : base(e)
            { }

            public override void Intersect(Entity[] yes)
            {
                foreach (var item in yes)
                {
                    if (item.Equals(E)) continue;
                    
                }
            }

            
        }


    }
}
