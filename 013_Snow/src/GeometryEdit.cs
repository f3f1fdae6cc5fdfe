/*
 * Tracks colour and EditText calls without forwarding colour to the base class. Only the first
 * string after each EditText is handed to the base drawing, together with a snapshot of the world
 * matrix. When EditBegin is called back, the fields record the hit, and END blocks any later
 * string.
 */
using System.Collections.Generic;
using System.Drawing;
using Grand;

namespace Snow
{
    /// <summary>
    /// Finds the editable text under the pick box: the first string drawn right after an
    /// EditText(data) call whose strokes touch the box sets END and keeps the string, its
    /// placement, colour, the data, which EditText call it follows (Index, from 0) and whether it
    /// is multiline text.
    /// </summary>
    internal class GeometryEdit : GeometryPick
    {
        internal bool END;
        internal string Text;
        internal object Data;
        internal Point3d Point;
        internal double Height;
        internal double Angle;
        internal double Xscale;
        internal int Alignment;
        internal byte R, G, B;
        internal int Index = -1;
        internal bool Multi;

        private int editCount;
        private object editData;
        private bool editPending, multi;
        private Matrax3d outer;

        internal GeometryEdit(Context g, Dictionary<string, DimType> d, int w, int h, Bounds box)
            : base(g, d, w, h, false, box)
        {
        }

        public override void SetColor(Color c) { SetColor(c.R, c.G, c.B); }
        public override void SetColor(byte r, byte g, byte b, byte a) { SetColor(r, g, b); }
        /// <summary>
        /// R, G and B therefore hold the last colour set before the hit string.
        /// </summary>
        public override void SetColor(byte r, byte g, byte b)
        {
            LastColor_R = r;
            LastColor_G = g;
            LastColor_B = b;
        }

        public override void EditText(object data)
        {
            editData = data;
            // The count keeps rising after a hit, but Index is fixed at the moment of EditBegin.
            editCount++;
            editPending = true;
        }

        public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            // Strings with no EditText before them, and all strings once one has matched, are not
            // drawn at all.
            if (!editPending || END) return;
            // The snapshot is taken before the base draws, so Point uses the transform in force at
            // this call.
            outer = worldMatrax;
            base.DrawString(txt, pt, H, A, Xz, alignment);
            // Cleared afterwards, so only the first string after EditText is tested.
            editPending = false;
        }

        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (!editPending || END) return;
            // Set only around the base call, so that EditBegin can tell multiline text apart.
            multi = true;
            outer = worldMatrax;
            base.DrawMString(txt, pt, H, A, Xz, alignment);
            multi = false;
            editPending = false;
        }

        protected override void EditBegin(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            END = true;
            Text = txt;
            Data = editData;
            // The local pt is mapped to world coordinates with the snapshot.
            Point = outer * pt;
            Height = H;
            Angle = A;
            Xscale = Xz;
            Alignment = alignment;
            R = LastColor_R;
            G = LastColor_G;
            B = LastColor_B;
            // Converts the running count to the zero-based number of the EditText call that armed
            // this string, the same numbering GeometryCoust uses.
            Index = editCount - 1;
            Multi = multi;
        }
    }
}
