/*
 * Models the hook at a steel bar end as either one of four preset kinds or a chain of segments,
 * each a signed turn angle with a length or length range. Creator parses user text into either
 * form and GetText turns it back into text; the converter gives a property grid some sample
 * strings. The geometry methods walk the segments in order, turning a running direction by each
 * angle and stepping by each segment's minimum length, to produce points or place length labels.
 * Write and Read share one byte layout, which Clone reuses to copy a hook.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Versioning;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Snow;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using Microsoft.VisualBasic;
using Earth.Steel;
using Grand;
namespace Earth
{
    /// <summary>
    /// A hook is either a preset kind (mDataType 1 to 4) with no segments, or kind 0 whose shape is
    /// the segment array; every geometry and drawing method returns early for presets.
    /// </summary>
    [TypeConverterAttribute(typeof(SteelHookConverter)), Serializable()]
    public class SteelHook
    {
        /// <summary>
        /// 0 means the hook is described by mData; 1 to 4 map to "S", "FS", "T" and "F" in both
        /// Creator and GetText.
        /// </summary>
        private byte mDataType = 0;

        /// <summary>
        /// Segments in order outward from the bar; null means none. Count treats null as zero, but
        /// Length and the indexer index it directly.
        /// </summary>
        private Hpart[] mData = null;
        public int DataType { get { return mDataType; } }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public SLength Length(int t)
        {
            // A negative index counts from the end: with 3 segments, t = -1 becomes 2.
            if (t < 0)
            {
                t += mData.Length;
            }
            return mData[t].Length;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int GetLength(int zj)
        {
            if (Count == 0)
            {
                return 0;
            }
            // Angle factors are summed first, multiplied by zj once and truncated to int, then
            // added to the summed minimum lengths. Example: minimums 100 and 150, ZJ.Koujian
            // giving 0.5 for each angle, zj 20: 250 + (int)(1.0 * 20) = 270. A negative total is
            // clamped to 0.
            float zhekou = 0;
            int len = 0;
            for (int t = 0; t < Count; t++)
            {
                zhekou += ZJ.Koujian(mData[t].Angle);
                len += mData[t].Min;
            }
            len += (int)(zhekou*zj);
            return len >= 0 ? len : 0;
        }
        /// <summary>
        /// Used by Creator and Read; leaves kind 0 with no segments until the caller fills mData.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private SteelHook()
        {
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private SteelHook(int typ)
        {
            mDataType = (byte)typ;
            mData = null;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static SteelHook Creator(string txt)
        {
            // TrimStart with an empty array removes leading whitespace; upper-casing lets
            // lowercase letters match the checks below.
            txt = txt.TrimStart(new char[] { }).ToUpper();
            if (txt.Length == 0)
            {
                return null;
            }
            // Only the first character decides a preset, so anything after it is ignored; the
            // second character code listed is accepted as an equivalent of the letter.
            if ((txt[0] == 'S' || txt[0] == (char)19997))
            {
                return new SteelHook(1);
            }
            if ((txt[0] == 'T' || txt[0] == (char)22871))
            {
                return new SteelHook(3);
            }
            // "F" followed by "S" (or its equivalent code) gives kind 2; "F" alone or followed by
            // anything else gives kind 4.
            if (txt[0] == 'F' || txt[0] == (char)21453)
            {
                if (txt.Length > 1)
                {
                    if (txt[1] == 'S' || txt[1] == (char)19997)
                    {
                        return new SteelHook(2);
                    }
                }
                return new SteelHook(4);
            }

            // err is set to 1 when an angle was read but its length was missing or under 50; that
            // case rejects the text instead of falling back to a plain number.
            int err = 0;
            Hpart[] ds = Dismantling(txt, ref err);
            if (ds == null && err == 1)
            {
                return null;
            }
            // Fallback when no segment parsed: the whole text is read as one number, magnitudes
            // under 50 are rejected and the sign picks the turn, so "-200" gives a single -90
            // degree segment of length 200.
            if (ds == null)
            {
                int zp = (int)Text.Val(txt);
                if (Math.Abs(zp) < 50)
                {
                    return null;
                }
                if (zp < 0)
                {
                    ds = new Hpart[] { new Hpart(-90, (ushort)Math.Abs(zp)) };
                }
                else
                {
                    ds = new Hpart[] { new Hpart(90, (ushort)zp) };
                }
            }
            SteelHook w = new SteelHook();
            w.mData = ds;
            return w;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public string GetText()
        {
            if (mDataType == 1)
            {
                return "S";
            }
            if (mDataType == 2)
            {
                return "FS";
            }
            if (mDataType == 3)
            {
                return "T";
            }
            if (mDataType == 4)
            {
                return "F";
            }
            // A kind-0 hook with no segments prints "L0", one of the converter's sample strings.
            if (mData == null || mData.Length == 0) return "L0";
            var s = new StringBuilder();
            for (int i = 0; i < mData.Length; i++)
            {
                // Segments are joined with "+", each printed by Hpart.ToString as the angle, a
                // tilde and the length text.
                s.Append(mData[i].ToString());
                if (i < mData.Length - 1)
                {
                    s.Append("+");
                }
            }
            return s.ToString();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public SteelHook(IList<Hpart> hs)
        {
            // The list is copied into a new array; an empty list gives an empty array, not null.
            mData = hs.ToArray();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public SteelHook(params int[] vs)
        {
            // No values leaves the hook at kind 0 with no segments.
            if (vs.Length == 0)
            {
                return;
            }
            if (vs.Length == 1)
            {
                // A single value is a length; its sign picks a 90 or -90 turn.
                mData = new Hpart[] { new Hpart((short)(vs[0] >= 0 ? 90 : -90), (ushort)Math.Abs(vs[0]), 0) };
                return;
            }
            List<Hpart> list = new List<Hpart>();
            // Otherwise values are read as angle, length pairs, so an odd trailing value is
            // ignored; (90, 200, 45) gives one pair. Pairs whose Min is 20 or less are dropped.
            for (int i = 1; i < vs.Length; i += 2)
            {
                Hpart h = new Hpart((short)vs[i - 1], (ushort)Math.Abs(vs[i]), 0);
                if (h.Min > 20)
                {
                    list.Add(h);
                }
            }

            // If every pair was dropped, mData stays null.
            if (list.Count > 0)
            {
                mData = list.ToArray();
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public SteelHook(bool isL, Vector2d f, Vector2d wf, double wl)
        {
            // The scalar f * wf is treated as the cosine of the turn angle; Math.Acos gives
            // radians, converted to degrees and truncated to a whole number.
            short angle = (short)(Math.Acos(f * wf) * 57.29577951308232);

            // Turns under 10 degrees or lengths under 50 leave the hook with no segment.
            if (angle < 10 || wl < 50)
            {
                return;
            }
            // The sign of f % wf picks the turn side; isL flips it, so the two bar ends get
            // opposite signs for the same geometry.
            short lr = (short)((f % wf > 0) ? 1 : (-1));

            if (isL) lr = (short)-lr;

            angle *= lr;
            mData = new Hpart[] { new Hpart(angle, (ushort)wl) };
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool Equals(object obj)
        {
            if (!(obj is SteelHook))
            {
                return false;
            }
            SteelHook w2 = (SteelHook)obj;
            // The preset kind must match first; kind-0 hooks then compare segment by segment on
            // Angle and Length, in order.
            if (mDataType != w2.mDataType)
            {
                return false;
            }
            if (mData == null && w2.mData == null)
            {
                return true;
            }
            if (mData == null && w2.mData != null)
            {
                return false;
            }
            if (mData != null && w2.mData == null)
            {
                return false;
            }
            if (mData.Length != w2.mData.Length)
            {
                return false;
            }
            for (int i = 0; i < mData.Length; i++)
            {
                if (mData[i].Angle != w2.mData[i].Angle)
                {
                    return false;
                }
                if (mData[i].Length != w2.mData[i].Length)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Null-tolerant comparison: two nulls are equal, one null against a hook is not.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool Equals(SteelHook w1, SteelHook w2) { if (w1 == null && w2 == null) { return true; } else if (w1 != null && w2 != null) { return w1.Equals(w2); } return false; }


        [MethodImpl(MethodImplOptions.NoInlining)]
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public int Count
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get { if (mData == null) return 0; return mData.Length; }
        }

        public Hpart this[int i]
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Negative indices count from the end, as in Length; Add relies on this with -1.
                if (i < 0)
                {
                    i += mData.Length;
                }
                return mData[i];
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                if (i < 0)
                {
                    i += mData.Length;
                }

                mData[i] = value;
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void GetPoints(List<Point3d> points, Point3d pt, Vector3d direction, Vector3d plane, bool isL)
        {
            List<Point3d> v = new List<Point3d>();
            // Presets and hooks without segments add no points.
            if (mDataType > 0 || mData == null || mData.Length == 0) { return; }
            Vector3d d = direction;
            Point3d p = pt;
            for (int i = 0; i < mData.Length; i++)
            {
                // Each segment turns the running direction by its angle, using a rotation built
                // from plane, then steps by its Min, so each added point is a segment end; pt
                // itself is never added. The angle is negated unless isL.
                double a = mData[i].HAngle;
                if (!isL)
                {
                    a = -a;
                }
                Grand.Matrax3d m = Grand.Matrax3d.CreateRotate(plane, a);
                d = m * d;
                p = p + d * mData[i].Min;
                v.Add(p);
            }
            // For the left end the collected points are reversed, so the appended run ends at the
            // point nearest pt.
            if (isL)
            {
                v.Reverse();
            }
            points.AddRange(v);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void GetPoints(List<Point2d> points, Point2d pt, Vector2d direction, bool isL)
        {
            List<Point2d> v = new List<Point2d>();
            if (mDataType > 0 || mData == null || mData.Length == 0) { return; }
            Vector2d d = direction;
            Point2d p = pt;
            // Here the turn sign depends on Geometry.Reading of the start direction rather than
            // isL; isL only controls the reversal.
            int opzt = Geometry.Reading(direction);
            for (int i = 0; i < mData.Length; i++)
            {
                double a = mData[i].HAngle;

                if (opzt != 1)
                {
                    a = -a;
                }
                d = d.Rotate(a);
                p = p + d * mData[i].Min;
                v.Add(p);
            }
            if (isL)
            {
                v.Reverse();
            }
            points.AddRange(v);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void DrawText(Snow.Geometry g, double txtH, Point2d pt, Vector2d direction, bool isL, double off)
        {
            // Nothing is drawn for presets, empty hooks or text heights under 2.
            if (mDataType > 0 || mData == null || mData.Length == 0 || txtH < 2) { return; }
            char setup = isL ? 'L' : 'R';
            Vector2d d = direction;
            Point2d p = pt;
            int zz = Geometry.Reading(direction);
            bool downweb = false;
            for (int i = 0; i < mData.Length; i++)
            {
                double a = mData[i].HAngle;
                if (zz != 1)
                {
                    a = -a;
                }
                d = d.Rotate(a);
                // The label starts at the segment midpoint (half its Min) and is pushed sideways
                // by off, on the side given by Reading of the segment direction.
                Point2d p1 = p + d * mData[i].Min * 0.5;
                int op = Geometry.Reading(d);

                p1 = p1 + d.Rotate90() * off * op;

                var vec = d * op;

                // The text angle is taken from the segment direction flipped by op, before op is
                // changed below.
                double angle = vec.Angle();

                // uu is one text height plus both offsets, measured perpendicular to the segment;
                // the shifts below move the label by this whole band.
                Vector2d uu = d.Rotate90() * (txtH + off * 2);

                // A segment reading as -1 moves by uu and flips op; a start direction reading as 1
                // moves back by uu and flips op again, so op ends up choosing the direction of the
                // extra shift.
                if (op == -1)
                {
                    p1 += uu;
                    op = op * -1;
                }

                if (zz == 1)
                {
                    p1 -= uu;
                    op = op * -1;
                }
                // downweb alternates on every segment, so every second label moves by one more
                // band in the direction op now gives.
                if (downweb)
                {
                    if (op == 1)
                    {
                        p1 -= uu;
                    }
                    else
                    {
                        p1 += uu;

                    }
                }
                downweb = !downweb;
                // The tag is the side letter followed by the character whose code equals the
                // segment index, not the digit.
                g.EditText(setup + "" + (char)i);

                g.DrawString(mData[i].LenString(), p1.To3d(), txtH, angle, 0.7, 1);

                // Advances to the segment end using Min, matching GetPoints.
                p = p + d * mData[i].Min;

            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool ReceiveInput(string txt,int t)
        {
            // A missing length reads as ZERO. A zero value on the last segment removes it;
            // otherwise lengths with Min under 30 are refused and the segment keeps its angle but
            // takes the new length.
            SLength v = SLength.Extract(ref txt) ?? SLength.ZERO;

            if (v.IsZero&&t==Count-1)
            {
                RemoveAt(-1);
                return true;
            }
            if (v.Min < 30)
            {
                return false;
            }
            Hpart x = mData[t];
            x.Length = v;
            mData[t] = x;
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Write(SnowFile f)
        {
            // Layout: kind byte; for kind 0 only, a single count byte and then each segment as
            // written by Hpart.Write.
            f.WriteByte(mDataType);
            if (mDataType == 0)
            {
                int count = mData != null ? mData.Length : 0;
                f.WriteByte((byte)count);
                for (byte i = 0; i < count; i++)
                {
                    mData[i].Write(f);
                }
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static SteelHook Read(SnowFile f)
        {
            // Mirrors Write. A count of 0 leaves mData null, so an empty array reads back as null;
            // Count gives 0 either way.
            SteelHook s = new SteelHook();
            s.mDataType = (byte)f.ReadByte();
            if (s.mDataType == 0)
            {
                int count = f.ReadByte();
                if (count > 0)
                {
                
                    s.mData = new Hpart[count];
                    for (int i = 0; i < count; i++)
                    {
                        s.mData[i] = Hpart.Read(f);
                    }
                }
            }
            return s;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public SteelHook Clone()
        {
            // Copies by writing to a new SnowFile, rewinding to 0 and reading back, so the copy
            // shares no segment array with this hook.
            SnowFile f = new SnowFile();
            Write(f);
            f.Position = 0;
            SteelHook s = SteelHook.Read(f);
            f.Close();
            return s;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Add(Hpart h)
        {
            // Grows the array by one and writes through the indexer with -1, so the new segment is
            // always last.
            if (mData == null)
            {
                mData = new Hpart[1];
            }
            else
            {
                Array.Resize(ref mData, mData.Length + 1);
            }
            this[-1] = h;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void RemoveAt(int i)
        {
            // Empty hooks and out-of-range indices are ignored without error.
            if (mData == null || mData.Length == 0)
            {
                return;
            }
            if (i < 0)
            {
                i += mData.Length;
            }
            if (i < 0 || i >= mData.Length)
            {
                return;
            }
            // Removing the only segment sets mData to null, keeping null as the single empty form
            // Read produces.
            if (mData.Length == 1)
            {
                mData = null;
                return;
            }
            // Shifts later segments left by one, then drops the duplicated last slot.
            for (int j = i; j < mData.Length - 1; j++)
            {
                mData[j] = mData[j + 1];
            }
            Array.Resize(ref mData, mData.Length - 1);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool FindStart(string txt, ref int i)
        {
            // Advances i to the next '+', '-' or digit, stopping on a sign so the following
            // ReadInt can read it; returns true when the text runs out.
            while (i < txt.Length)
            {
                if (txt[i] == '+' || txt[i] == '-' || char.IsNumber(txt[i]))
                {
                    break;
                }
                i += 1;
            }
            return i == txt.Length;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static Hpart[] Dismantling(string txt, ref int err)
        {
            // Reads segments until the text runs out or one fails; the loop's own increment steps
            // over the character right after each segment, such as the '+' separator.
            int i = 0;
            if (FindStart(txt, ref i))
            {
                return null;
            }
            List<Hpart> l = new List<Hpart>();
            for (; i < txt.Length; i++)
            {
                if (FindStart(txt, ref i))
                {
                    break;
                }
                Hpart? p = Dismantling(txt, ref i, ref err);
                if (p == null)
                {
                    break;
                }
                l.Add(p.Value);
            }
            // No segment read gives null, so Creator falls back to a plain number unless err was
            // set.
            if (l.Count == 0)
            {
                return null;
            }
            return l.ToArray();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static Hpart? Dismantling(string txt, ref int i, ref int err)
        {
            // Angle magnitudes outside 10 to 170 end parsing without setting err, keeping any
            // segments already read.
            int? a = Text.ReadInt(txt, ref i);
            if (a == null || Math.Abs(a.Value) > 170 || Math.Abs(a.Value) < 10)
            {
                return null;
            }
            if (FindStart(txt, ref i))
            {
                return null;
            }

            // A missing length or one under 50 sets err = 1; Creator acts on it only when no
            // segment was collected at all.
            var v1 = Text.ReadInt(txt, ref i);
            if (v1 == null || Math.Abs(v1.Value) < 50)
            {
                err = 1;
                return null;
            }
            int? v2 = null;
            // A "~" right after the length introduces a second length; one under 50 is ignored, so
            // "90~200~40" gives angle 90 and length 200 only.
            if (i < txt.Length && txt[i] == '~')
            {
                i += 1;
                v2 = Text.ReadInt(txt, ref i);
                if (v2 == null)
                {
                    return null;
                }
            }
            if (v2 != null && Math.Abs(v2.Value) >= 50)
            {
                return new Hpart((short)a.Value, (ushort)Math.Abs(v1.Value), (ushort)Math.Abs(v2.Value));
            }

            return new Hpart((short)a.Value, (ushort)Math.Abs(v1.Value));
        }
    }

    /// <summary>
    /// One hook segment: a signed turn in degrees and its length, where Min is the value used by
    /// geometry and GetLength.
    /// </summary>
    public struct Hpart
    {
        /// <summary>
        /// Signed degrees; the sign picks the turn side and ToString prints it as is.
        /// </summary>
        public short Angle;
        /// <summary>
        /// Holds one length or a two-value range (the second is 0 when absent); Min feeds geometry
        /// and validation.
        /// </summary>
        public SLength Length;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Hpart(short a, ushort l)
        {
            Angle = a;
            Length = new SLength(l, 0);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Hpart(short a, ushort la, ushort lb)
        {
            Angle = a;
            Length = new SLength(la, lb);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Hpart(short a, SLength v)
        {
            Angle = a;
            Length = v;
        }

        /// <summary>
        /// Converts degrees to radians for the rotations in GetPoints and DrawText.
        /// </summary>
        internal double HAngle { [MethodImpl(MethodImplOptions.NoInlining)]
        get { return (Angle * 0.017453292519943295); } }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public string LenString()
        {
            return Length.ToString();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override string ToString()
        {
            return Angle + "~" + LenString();
        }
        public int Min { [MethodImpl(MethodImplOptions.NoInlining)]
        get { return Length.Min; } }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal void Write(SnowFile f)
        {
            // Angle is written as Int16, then the length by its own Write; Read takes the length
            // back with ReadObject, so the two must keep one layout.
            f.WriteInt16(Angle);
            Length.Write(f);


        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static Hpart Read(SnowFile f)
        {
            short a = f.ReadInt16();
            SLength l = f.ReadObject<SLength>();
            return new Hpart(a, l);

        }

    }


    class SteelHookConverter : StringConverter
    {
        /// <summary>
        /// Sample strings the property grid lists; as a StringConverter the list is not exclusive,
        /// so free text can still be typed and goes through Creator.
        /// </summary>
        static string[] WGS = new string[] { "S", "FS", "L0", "L0+L0", "L0~50L0+L0~50L0" };


        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new TypeConverter.StandardValuesCollection(WGS);
        }

    }
}
