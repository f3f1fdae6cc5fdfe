/*
 * Parses, stores and serializes an entry made of a count and two parts, a JB value and a ZJ value,
 * written in text as digits followed by one of H, W or S and then one of A through F, such as
 * "3HB". Extract reads one entry from the front of a string and can remove it, so Explode(string)
 * can walk a whole list of entries. The implicit string conversion uses Extract without removing
 * anything. Write and Read move the same three fields through late-bound calls in matching order.
 * The Explode overloads expand entries into one JB_ZJ pair per counted unit.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Grand;

namespace Earth.Steel
{
    public struct CountedItem
    {
        /// <summary>
        /// A count of 0 marks the entry as empty in IsEmpty, ToString and RepString.
        /// </summary>
        private ushort m_sl;
        private JB m_jb;
        private ZJ m_zj;

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public CountedItem(ushort sl, JB jb, ZJ zj)
        {
            m_sl = sl;
            m_jb = jb;
            m_zj = zj;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static CountedItem? Extract(ref string v, bool del = false)
        {
            ushort num = 0;
            JB category = default(JB);
            ZJ zone = default(ZJ);
            // Null and "" return null before the pattern is tried, which is what stops
            // Explode(string) once its input is used up.
            if (string.IsNullOrEmpty(v))
            {
                return null;
            }
            // The pattern is anchored at the start after optional whitespace, so only a leading
            // entry matches: "  12WC..." yields sl "12", jb "W" and zj "C", while "x12WC" does not
            // match.
            string pattern = "^\\s*(?<sl>\\d+)(?<jb>[HWS])(?<zj>[ABCDEF])";
            GroupCollection groups = Text.GetGroups(ref v, pattern, del);
            // When the pattern does not match, there are no groups and no entry to build, so the
            // result is null.
            if (groups == null)
            {
                return null;
            }
            // The digit group has no length limit, so a count above 65535 makes Convert.ToUInt16
            // throw an OverflowException instead of returning null.
            num = Convert.ToUInt16(groups["sl"].Value);
            // Each single letter is turned into a JB or ZJ through that type's explicit conversion
            // from string.
            category = (JB)groups["jb"].Value;
            zone = (ZJ)groups["zj"].Value;
            return new CountedItem(num, category, zone);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static implicit operator CountedItem(string v)
        {
            CountedItem? item = Extract(ref v, false);
            // A string with no leading entry converts to the default value, whose count of 0 makes
            // IsEmpty true.
            return (!item.HasValue) ? default(CountedItem) : item.Value;
        }

        public int Count
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                return m_sl;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            set
            {
                // The int is cast to ushort without a range check, so 70000 is stored as 4464 and
                // -1 as 65535.
                m_sl = (ushort)value;
            }
        }

        public JB FirstPart
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                return m_jb;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            set
            {
                m_jb = value;
            }
        }

        public ZJ SecondPart
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                return m_zj;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            set
            {
                m_zj = value;
            }
        }

        public JB_ZJ Pair
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                return new JB_ZJ(m_jb, m_zj);
            }
        }

        public string RepString
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                // An entry with a zero count, or a ZJ equal to 0, renders as "". Otherwise the
                // count is followed by the JB's RepString and the ZJ's ToString. ToString below
                // differs only in using the JB's ToString.
                return (m_sl == 0 || m_zj == 0) ? "" : (m_sl.ToString() + m_jb.RepString + m_zj.ToString());
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override string ToString()
        {
            return (m_sl == 0 || m_zj == 0) ? "" : (m_sl.ToString() + m_jb.ToString() + m_zj.ToString());
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static CountedItem operator +(CountedItem j1, int v)
        {
            // The sum is cast to ushort without a range check, so in the default unchecked context
            // 65535 + 1 wraps to 0. A negative v subtracts without the clamp that the minus
            // operator applies.
            return new CountedItem((ushort)(j1.m_sl + v), j1.m_jb, j1.m_zj);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static CountedItem operator -(CountedItem j, int l)
        {
            // Subtraction is done in int and then clamped, so a count of 3 minus 5 gives 0 rather
            // than wrapping.
            int num = j.m_sl - l;
            if (num < 0)
            {
                num = 0;
            }
            return new CountedItem((ushort)num, j.m_jb, j.m_zj);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static bool operator ==(CountedItem j1, CountedItem j2)
        {
            // Two entries are equal only when count, JB and ZJ all match. Equals below reuses this
            // test, and != is its exact negation.
            return j1.m_jb == j2.m_jb && j1.m_zj == j2.m_zj && j1.m_sl == j2.m_sl;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static bool operator !=(CountedItem j1, CountedItem j2)
        {
            return j1.m_jb != j2.m_jb || j1.m_zj != j2.m_zj || j1.m_sl != j2.m_sl;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override bool Equals(object obj)
        {
            if (!(obj is CountedItem))
            {
                return false;
            }
            CountedItem item = (CountedItem)obj;
            return item == this;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public override int GetHashCode()
        {
            // The hash is left to ValueType's implementation rather than being combined from the
            // three fields.
            return base.GetHashCode();
        }

        public bool IsEmpty
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                // This is the same test that ToString and RepString use, so every empty entry
                // renders as "".
                return m_sl == 0 || m_zj == 0;
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void Write(object f)
        {
            // f is late-bound, so the passed object only needs a Write method that accepts the
            // ushort count. The JB and ZJ then write themselves to the same object. Read must
            // consume the fields in this same order.
            NewLateBinding.LateCall(f, null, "Write", new object[]
            {
                m_sl
            }, null, null, null, true);
            m_jb.Write(f);
            m_zj.Write(f);
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static CountedItem Read(object f)
        {
            // Reads the count through a late-bound ReadUInt16, then hands off to JB.Read and
            // ZJ.Read, mirroring the order in Write. Any change to one order without the other
            // would misalign every later field.
            ushort sl = Conversions.ToUShort(NewLateBinding.LateGet(f, null, "ReadUInt16", new object[0], null, null, null));
            JB jb = JB.Read(f);
            ZJ zj = ZJ.Read(f);
            return new CountedItem(sl, jb, zj);
        }

        public JB_ZJ AltPair
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
            get
            {
                // Gives the same pair as Pair, but built through the FirstPart and SecondPart
                // properties rather than the fields.
                return new JB_ZJ(FirstPart, SecondPart);
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static JB_ZJ[] Explode(string txt)
        {
            List<JB_ZJ> list = new List<JB_ZJ>();
            // The loop ends only when Extract returns null, so it relies on del being true to
            // consume each matched entry from txt. "2HA1WB" gives three pairs, two for 2HA, one for 1WB.
            while (true)
            {
                CountedItem? item = Extract(ref txt, true);
                if (!item.HasValue)
                {
                    break;
                }
                JB_ZJ[] array = Explode(item.Value);
                if (array != null)
                {
                    list.AddRange(array);
                }
            }
            // Returns null rather than an empty array when no pairs were produced, including when
            // every entry read had a count of 0, such as "0HA".
            return (list.Count == 0) ? null : list.ToArray();
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static JB_ZJ[] Explode(IList<CountedItem> vs)
        {
            // A null or empty list gives null. Entries with a count of 0 add nothing, so a list of
            // only such entries also gives null.
            if (vs == null || vs.Count == 0)
            {
                return null;
            }
            List<JB_ZJ> list = new List<JB_ZJ>();
            for (int i = 0; i < vs.Count; i++)
            {
                JB_ZJ[] array = Explode(vs[i]);
                if (array != null)
                {
                    list.AddRange(array);
                }
            }
            return (list.Count == 0) ? null : list.ToArray();
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static JB_ZJ[] Explode(CountedItem vs)
        {
            // Count comes from a ushort, so it is never negative and this returns null only for a
            // count of 0.
            if (vs.Count < 1)
            {
                return null;
            }
            // One slot is made per unit, so a count of 4 gives four identical copies of Pair.
            JB_ZJ[] array = new JB_ZJ[vs.Count];
            for (int i = 0; i < vs.Count; i++)
            {
                array[i] = vs.Pair;
            }
            return array;
        }
    }
}
