/*
 * Mutable node for one polygon edge. It holds its Bot, Curr and Top points, winding counters and
 * OutIdx, together with the Next and Prev links and further links for the LML, AEL and SEL lists.
 */
using System;
using System.Runtime.CompilerServices;

namespace Earth.Arith
{
    class Edge<T>
    {
        internal Point2<T> Bot;
        internal Point2<T> Curr;
        internal Point2<T> Top;
        internal Point2<T> Delta;
        internal double Dx;
        internal EdgeSide Side;
        internal Int32 WindDelta;
        internal Int32 WindCnt;
        internal Int32 WindCnt2;
        internal Int32 OutIdx;
        internal Edge<T> Next;
        internal Edge<T> Prev;
        internal Edge<T> NextInLML;
        internal Edge<T> NextInAEL;
        internal Edge<T> PrevInAEL;
        internal Edge<T> NextInSEL;
        internal Edge<T> PrevInSEL;

        /// <summary>
        /// Sets only the ring links and the current point, and starts OutIdx at -1.
        /// </summary>
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 internal static void InitEdge(Edge<T> e, Edge<T> eNext, Edge<T> ePrev, Point2<T> pt)
        {
            e.Next = eNext;
            e.Prev = ePrev;
            e.Curr = pt;
            e.OutIdx = -1;
        }
    }
}
