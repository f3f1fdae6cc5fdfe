/*
 * Runs an interactive extend command for 2D segments. Extend first asks for boundary objects
 * (segments or polylines). It then loops, asking the user to pick segments to extend, until that
 * prompt returns anything but OK. When no boundaries were chosen, every visible segment or
 * polyline that was not picked serves as a boundary for that round only. Compute wraps each picked
 * entity in an EntityL or EntityP and intersects it with all boundaries, and it starts extending
 * only after every wrapper has intersected. The end that moves is the one whose half of the
 * segment the pick box touches.
 */
using System;
using Grand;
using System.Linq;
namespace Snow
{
    /// <summary>
    /// 传入一个边界参照数组和目标对象的延伸函数
    /// </summary>
    static class ExtendEntity
    {
        #region 延伸类
        /// <summary>
        /// 延伸对象基类
        /// </summary>
        class EntityO
        {
            protected Entity E;
            /// <summary>
            /// MinPot holds the nearest hit before the start and MaxPot the nearest hit past the
            /// end, each with its line parameter stored in Z. A Z of 0 means no hit has been
            /// recorded yet.
            /// </summary>
            protected Point3d MinPot = new Point3d(0, 0, 0);
            protected Point3d MaxPot = new Point3d(0, 0, 0);
            public EntityO(Entity e)
            {
                E = e;
            }
            public virtual void Intersect(Entity[] yes)
            {
            }
            public virtual void Extend(Bound2d box, Editor t)
            {
            }
        }
        /// <summary>
        /// 线段延伸类
        /// </summary>
        class EntityL : EntityO
        {
            Line2d Line;
            double Len;
            /// <summary>
            /// 构造函数
            /// </summary>
            /// <param name="e"></param>
            public EntityL(Entity e)
                : base(e)
            {
                var se = e as ISegment2D;
                Line = new Line2d(se.Start, se.End);
                // Len is the segment's extent measured along Line.Vector, the same measure Add
                // uses for each hit. This places the start at 0 and the end at Len.
                Len = Line.Vector * (se.End - se.Start);

            }
            /// <summary>
            /// 此方法是求边界相参 的函数,由 Compute方法尝试 初始化MinPot,MaxPot
            /// </summary>
            /// <param name="yes"></param>
            public override void Intersect(Entity[] yes)
            {
                foreach (Entity item in yes)
                {
                    // Skipping the entity itself means a segment is never its own boundary.
                    if (item.Equals(E)) continue;
                    // Anything that is not a segment is treated as a polyline; the selection
                    // filters admit only these two kinds.
                    if (item is ISegment2D)
                    {
                        IntersectL(item as ISegment2D);
                    }
                    else IntersectP(item as IPolyline2D);
                }
            }
            /// <summary>
            /// 求出相截的点有可能多个添加点如果这点的参数比当前的参数最小则替换那么 最后被替换的点就是他，以此类推
            /// </summary>
            /// <param name="ps"></param>
            void Add(Point2d[] ps)
            {
                foreach (var item in ps)
                {
                    // Projects the hit onto the line: d below 0 lies before the start and d above
                    // Len lies past the end. Hits within 1 unit of the segment's span, such as d =
                    // -0.5 or Len + 0.5, are dropped.
                    var d = Line.Vector * (item - Line.Point);
                    if (d < -1.0 || d > (Len + 1.0))///用原线段的范围 作出限定
                        Add(new Point3d(item.X, item.Y, d));
                }
            }
            void Add(Point3d pt)
            {///点的Z值作为参数
                if (pt.Z < 0)
                {///有大到小 参数值一直下降,到最小值
                    // Among hits before the start, keeps the largest parameter, which is the one
                    // nearest the start. With hits at -10 and then -3, MinPot ends at -3.
                    if (MinPot.Z == 0 || pt.Z > MinPot.Z)
                    {
                        MinPot = pt;
                    }
                }
                else if (pt.Z > Len)
                {/// 同理
                    // Among hits past the end, keeps the smallest parameter. With Len 10 and hits
                    // at 20 and 12, MaxPot ends at 12.
                    if (MaxPot.Z == 0 || pt.Z < MaxPot.Z)
                    {
                        MaxPot = pt;
                    }
                }
            }
            void IntersectL(ISegment2D k)
            {
                IntersectL(new SegmentLine2d(k.Start, k.End));
            }
            void IntersectL(Linear2d L2)
            {
                var ps = L2.IntersectPoint(Line);
                if (ps != null)
                {
                    Add(ps);
                }
            }
            void IntersectP(IPolyline2D p)
            {
                // A closed polyline starts at i = 0, so m wraps to Count-1 and the closing edge
                // from the last vertex to the first is tested too. An open polyline starts at 1.
                int st = p.Colsed ? 0 : 1;
                for (int i = st; i < p.Count; i++)
                {
                    int m = i == 0 ? p.Count - 1 : i - 1;
                    // The edge from vertex m to vertex i is straight when m's bulge is 0;
                    // otherwise an arc is built from that bulge. An arc that comes back null is
                    // skipped.
                    if (p.GetBulge(m) == 0)
                    {
                        IntersectL(new SegmentLine2d(p[m], p[i]));
                    }
                    else
                    {
                        var v = Arc2d.CreatorArc(p[m], p[i], p.GetBulge(m));
                        if (v != null)
                            IntersectL(v.Value);
                    }
                }
            }
            /// <summary>
            /// 主体对矩形框相参的一端延伸到求得的边界点
            /// </summary>
            /// <param name="box"></param>
            public override void Extend(Bound2d box, Editor t)
            {
                // Returns early when neither direction found a boundary.
                if (MinPot.Z == 0 && MaxPot.Z == 0) return;
                var e = E as ISegment2D;
                SegmentLine2d s = new SegmentLine2d(e.Start, e.End);
                // Tests which half of the segment the pick box touches: b1 for the start half and
                // b2 for the end half. A box crossing the midpoint sets both, so both ends may
                // move.
                bool b1 = box.Intersect(s.StartPoint, s.MidPoint);
                bool b2 = box.Intersect(s.MidPoint, s.EndPoint);
                if (b1 && MinPot.Z != 0)
                {
                    e.Start = MinPot.To2d();
                }
                if (b2 && MaxPot.Z != 0)
                {
                    e.End = MaxPot.To2d();
                }
                // Called once after the ends are set, even when the box touched neither half.
                E.Created();
            }
        }
        /// <summary>
        /// 多段线延伸类
        /// </summary>
        class EntityP : EntityO
        {
            public EntityP(Entity e)
                : base(e)
            {
            }
            public override void Intersect(Entity[] yes)
            {
                foreach (Entity item in yes)
                {
                    if (item.Equals(E)) continue;
                }
            }
        }
        #endregion
        /// <summary>
        /// 延伸方法
        /// </summary>
        /// <param name="t"></param>
        internal static void Extend(Editor t)
        {
            // yes stays null when the boundary prompt is not OK, which makes every round use
            // automatic boundaries.
            Entity[] yes = null;//要延边的对象
            PromptEntitySResult ret = t.SelectEntityS("选择对象", u => u is ISegment2D || u is IPolyline2D);
            if (ret.Status == PromptStatus.OK)
                yes = ret.Value;
            while (true)
            {
                PromptEntitySResult rt = t.PickEntityS("选择要延伸的对象", u => u is ISegment2D);
                if (rt.Status != PromptStatus.OK) return;
                // f records that this round used automatic boundaries, so they are cleared at the
                // end of the loop and rebuilt for the next pick.
                bool f = (yes == null);
                if (f)
                {
                    // Leaves every picked entity out of the boundaries. If nothing else is found,
                    // yes stays null and the round changes nothing.
                    var ds = t.FindEntityAll(u => (u is ISegment2D || u is IPolyline2D) && !rt.Value.Contains(u));
                    if (ds.Count > 0)
                    {
                        yes = ds.ToArray();
                    }
                }
                if (yes != null)
                {
                    t.StartRecord();
                    Compute(rt.Value, yes, rt.Bound, t);
                    t.EndRecord();
                }
                if (f)
                {
                    yes = null;
                }
            }

        }
        /// <summary>
        /// (边界参照)求交点,(矩形参照)决定延伸哪一端
        /// </summary>
        /// <param name="ses"></param>没选应该延伸对象
        /// <param name="yes"></param>选了应该延伸到的对象
        static void Compute(Entity[] ses, Entity[] yes, Bound2d box, Editor t)
        {
            // Segments get an EntityL; any other picked entity gets an EntityP.
            EntityO[] os = new EntityO[ses.Length];
            for (int i = 0; i < ses.Length; i++)
            {
                if (ses[i] is ISegment2D)
                {
                    os[i] = new EntityL(ses[i]);
                }
                else
                {
                    os[i] = new EntityP(ses[i]);
                }
                os[i].Intersect(yes);
            }
            for (int i = 0; i < ses.Length; i++)
            {
                os[i].Extend(box, t);
            }

        }
    }
}
