/*
 * A directed line figure between a start and an end point. It draws itself, takes matrix
 * transforms and drags, and is edited through two grips. GetGrips tags the start grip 1 and the
 * end grip 2, and MoveGrip uses those tags to choose which endpoint to move. File reading must
 * mirror writing: base data first, then start, then end.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace Forming
{
    /// <summary>二维直线：有向</summary>
    public class fLine : Figure
    {
        /// <summary>默认构造</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public fLine()
        {

        }
        /// <summary>使用起点终点坐标构造，单位mil</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public fLine(Pointf sp, Pointf ep)
        {
            this.sp = sp;
            this.ep = ep;
        }
        private Pointf sp;
        /// <summary>起点</summary>
        public Pointf Start
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return sp; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { sp = value; }
        }
        private Pointf ep;
        /// <summary>终点</summary>
        public Pointf End
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { return ep; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set { ep = value; }
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void Draw(Monitor g)
        {
            g.DrawLine(sp, ep);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void GetGrips(List<Grip> gs)
        {
            // The tags 1 and 2 stored with each grip are what MoveGrip later reads back as
            // gp.Data.
            gs.Add(new Grip(sp, 1, true));
            gs.Add(new Grip(ep, 2, false));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void MoveGrip(Grip gp, Vectorf v)
        {
            // Data must unbox to int. Any tag other than 1 or 2 leaves the line unchanged.
            int flag = (int)gp.Data;
            // The new endpoint is the grip's stored point plus v, not the current endpoint plus v.
            if (1 == flag)
                sp = gp.Point + v;
            else if (2 == flag)
                ep = gp.Point + v;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Transform(MatrixF m)
        {
            // Both endpoints go through the same matrix, so the line keeps its start-to-end
            // direction in the mapped space.
            this.sp = m * this.sp;
            this.ep = m * this.ep;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override bool Drag(MatrixF m, Editor e)
        {
            // Both endpoints go through the matrix, as the drag preview shows.
            Pointf sp2 = m * this.sp;
            Pointf ep2 = m * this.ep;
            this.sp = sp2;
            this.ep = ep2;
            // The figure is always updated, and the method reports success unconditionally.
            return true;
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void WriteFile(FStream f)
        {
            // Base data is written first; ReadFile reads in the same order, so the two methods
            // must change together.
            base.WriteFile(f);
            f.WPoint(sp);
            f.WPoint(ep);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void ReadFile(FStream f)
        {
            base.ReadFile(f);
            // Start is read before end, matching the order WriteFile used.
            sp = f.RPoint();
            ep = f.RPoint();
        }
    }
}
