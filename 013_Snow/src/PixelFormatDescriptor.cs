/*
 * Fields follow the Win32 layout in order, with defaults of size 40, version 1, 32 colour bits and
 * 24 depth bits. Flags and pixel type start at 0 unless they are set.
 */
using System;
using System.Runtime.InteropServices;

namespace Snow
{
    /// <summary>
    /// The Win32 PIXELFORMATDESCRIPTOR, as a blittable class so that it can be pinned and passed
    /// by reference.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal class PixelFormatDescriptor
    {
        [Flags]
        internal enum FLAGS : uint
        {
            /// <summary>
            /// These are the Win32 flag values and may be combined.
            /// </summary>
            PFD_DOUBLEBUFFER = 0x1,
            PFD_DRAW_TO_WINDOW = 0x4,
            PFD_SUPPORT_OPENGL = 0x20,
        }

        internal enum PIXEL_TYPE : byte
        {
            RGBA = 0,
        }

        /// <summary>
        /// The fields add up to 40 bytes: 2+2+4+1+1+8+5+1+4+12.
        /// </summary>
        internal ushort Size = 40;
        internal ushort Version = 1;
        internal FLAGS Flags;
        internal PIXEL_TYPE PixelType;
        internal byte ColorBits = 32;
        internal byte RedBits, RedShift, GreenBits, GreenShift, BlueBits, BlueShift, AlphaBits, AlphaShift;
        internal byte AccumBits, AccumRedBits, AccumGreenBits, AccumBlueBits, AccumAlphaBits;
        internal byte DepthBits = 24;
        internal byte StencilBits, AuxBuffers, LayerType, Reserved;
        internal uint LayerMask, VisibleMask, DamageMask;
    }
}
