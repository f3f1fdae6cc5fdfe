/*
 * Abstract base for lower-beam models edited through grips. Subclasses supply updating, drawing,
 * text input and grip handling. The base stores the foundation height jichuH, the upper height
 * upH, the protect object and the Jins array, with the heights defaulting to 500 and 300.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Grand;
using Snow;

namespace BasePlate
{
    abstract class LowerBeamBase
    {
        internal Protect protect;
        protected uint jichuH;
        protected uint upH;
        protected ProtectJin[] Jins;

        internal abstract void Update();

        internal abstract void DrawFacade(Geometry g);

        internal abstract void DrawPo(Geometry g);

        internal abstract bool ReceiveInput(string txt, object data);

        internal abstract void GetGripPo(List<Grip> gs, Entity e);

        internal abstract void MoveGripPo(Grip g, Vector3d offset);

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal LowerBeamBase()
        {
            jichuH = 500u;
            upH = 300u;
        }

        /// <summary>
        /// Total height, by default 500 + 300 = 800.
        /// </summary>
        internal virtual int Height
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (int)(jichuH + upH);
            }
        }

        internal int JicuH
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (int)jichuH;
            }
            // The setters cast straight to uint, so a negative value is stored as a very large
            // height.
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                jichuH = (uint)value;
            }
        }

        internal int FubanH
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (int)upH;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                upH = (uint)value;
            }
        }

        internal int QW
        {
            // Delegates to protect, which must be assigned before this is read.
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return protect.QW;
            }
        }
    }
}
