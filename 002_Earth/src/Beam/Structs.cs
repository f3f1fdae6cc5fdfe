/*
 * Parses three kinds of specification fragments out of a text string with regular expressions,
 * packs their counts and flags into small integer fields, formats them back to text, and streams
 * them through a writer or reader object. Each struct's Extract returns null when nothing matches.
 * Each Read consumes fields in the same order its Write emits them: Marker and SlotCode use kind,
 * diameter, then the packed 16-bit value, while SlotEntry uses count, flag byte, then diameter.
 * The stream object is used through dynamic, so a missing WriteUInt16 or ReadByte method fails
 * only at run time.
 */
using System;
using Earth.Steel;
using Grand;
namespace Earth.Beam
{
    //
    // 摘要:
    //     多个曲筋
    public struct Marker
    {
        public JB Kind;
        //
        // 摘要:
        //     直径
        public ZJ Area;
        //
        // 摘要:
        //     弧度
        private ushort m_jj;
        internal static string ParsePattern;
        static Marker()
        {
            // Built once, before the type is first used. A match must sit at the start of the
            // string or follow a half- or full-width comma or semicolon. The type group is A or B
            // in either case followed by a Roman numeral character, dia is a Text.Value match, and
            // the R-prefixed arc part is optional.
            Marker.ParsePattern = "(?<=[，；;,]|^)" + Text.Boundary(Text.Value + Text.OptWhiteSpace + "[UuＵｕ]") + Text.OptWhiteSpace + "(?i:(?<type>[ABab][ⅡⅢⅣⅤ]))" + Text.OptWhiteSpace + "(?<dia>" + Text.Value + ")(?:[RrＲｒ](?<arc>" + Text.Value + "))?";
        }
        public static Marker? Extract(ref string v, bool del=false)
        {
            System.Text.RegularExpressions.GroupCollection groups = Text.GetGroups(ref v, ParsePattern, del);
            Marker laJin;
            if (groups == null)
            {
                return null;
            }
            else
            {
                laJin = default(Marker);
                laJin.Kind = (JB)groups["type"].Value;
                laJin.Area = (ZJ)groups["dia"].Value;
                // The arc value is stored whole in the 16-bit field, but Count exposes only its
                // low 14 bits, so 20000 reads back as 3616.
                laJin.m_jj = (ushort)Text.Val(groups["arc"].Value);
                return laJin;
            }
        }
        public int Count
        {
            get
            {
                return m_jj & 0x3FFF;
            }
        }

        public override string ToString()
        {
            // A zero diameter formats as an empty string, so a default Marker prints nothing.
            if (Area.IsZero)
                return "";
            return "U" + (string)Kind + (string)Area + "R" + Count;
        }
        public string RepString()
        {
            if (Area.IsZero)
                return "";
            // Same layout as ToString, except the kind is formatted through Kind.RepString.
            return "U" + Kind.RepString + (string)Area + "R" + Count;
        }
        public void Write(object f)
        {
            // Kind, diameter, then the raw 16-bit value; Read below must keep this order.
            Kind.Write(f);
            Area.Write(f);
            ((dynamic)f).WriteUInt16(m_jj);
        }
        public static Marker Read(object f)
        {
            Marker laJin = default(Marker);
            laJin.Kind = JB.Read(f);
            laJin.Area = ZJ.Read(f);
            laJin.m_jj = ((dynamic)f).ReadUInt16();
            return laJin;
        }
    }
    //
    // 摘要:
    //     多个钢筋组合
    public struct SlotEntry
    {
        /// <summary>
        /// 数量
        /// </summary>
        private ushort m_sl;

        /// <summary>
        /// 钢筋类型,最高位为1时表示防裂
        /// </summary>
        private byte m_jb;

        /// <summary>
        /// Z级钢筋直径
        /// </summary>
        private ZJ m_zj;

        /// <summary>
        /// The flag goes into bit 7 of m_jb and the kind into bits 0–6. For example, kind 3 with b
        /// true stores 0x83, which Kind reads back as 3 and IsFlagged as true. Kind values must fit
        /// in seven bits.
        /// </summary>
        public SlotEntry(ushort sl, JB jb, ZJ zj, bool b)
        {
            m_sl = sl;
            var c = (b ? 1 : 0) << 7;
            m_jb = (byte)((int)jb | c);
            m_zj = zj;
        }
        /// <summary>
        /// 数量
        /// </summary>
        public int Slot { get { return m_sl; } set { m_sl = (ushort)value; } }

        //
        // 摘要:
        //     钢筋类型
        public JB Kind { get { return (JB)(m_jb & 0x7f); } set { m_jb = (byte)(m_jb & 0x80); m_jb = (byte)(m_jb | (byte)value); } }

        //
        // 摘要:
        //     Z级钢筋直径
        public ZJ Area { get { return m_zj; } set { m_zj = value; } }

        //
        // 摘要:
        //     是否为防裂
        public bool IsFlagged { get { return (m_jb >> 7) > 0; } set { m_jb = (byte)(m_jb & 0x7f); if (value) m_jb = (byte)(m_jb | 0x80); } }
        public string RepString
        {
            get
            {
                // An entry with a zero count or a zero diameter formats as an empty string,
                // matching IsEmpty.
                if (m_sl == 0 || m_zj == 0) return "";
                return m_sl + Kind.RepString + m_zj.ToString();
            }
        }
        public override string ToString()
        {
            if (m_sl == 0 || m_zj == 0) return "";
            return m_sl + (string)Kind + m_zj.ToString();
        }
        public bool IsEmpty { get { return m_sl == 0 || m_zj == 0; } }

        public static SlotEntry? Extract(ref string v, bool del=false)
        {
            ushort num = 0;
            JB jb = (JB)0;
            ZJ zj = (ZJ)0;
            if (string.IsNullOrEmpty(v))
            {
                return null;
            }
            else
            {
                string text;
                System.Text.RegularExpressions.GroupCollection groups;
                // Matches a decimal count, a 'g' with an optional 's', optional asterisks, an
                // optional single type letter, and a decimal diameter, allowing Text.OptWhiteSpace
                // between the parts.
                text = string.Format("(?<number>\\d+)gs?{0}(?<isB>\\**)(?<type>[rrＲｐppＰR])?{1}(?<dia>\\d+)", Text.OptWhiteSpace, Text.OptWhiteSpace);
                groups = Text.GetGroups(ref v, text, del);
                if (groups == null)
                {
                    return null;
                }
                else
                {
                    // Convert.ToUInt16 throws OverflowException for counts above 65535.
                    num = Convert.ToUInt16(groups["number"].Value);
                    jb = (JB)groups["type"].Value;
                    zj = (ZJ)groups["dia"].Value;
                    // The flag is set only when both asterisks and a type letter were matched;
                    // asterisks alone leave it clear.
                    return new SlotEntry(num, jb, zj, groups["isB"].Value != "" & groups["type"].Value != "");
                }
            }
        }
        public static implicit operator SlotEntry(string v)
        {
            var z = Extract(ref v);
            // Unparsable text converts to a default entry, which IsEmpty reports as empty, rather
            // than throwing.
            if (z == null) return new SlotEntry { };
            return z.Value;
        }
        public static explicit operator CountedItem(SlotEntry v)
        {
            // The flag bit is dropped; only the count, the 7-bit kind and the diameter carry over.
            return new CountedItem(v.m_sl, v.Kind, v.m_zj);
        }

        public void Write(object f)
        {
            ((dynamic)f).WriteUInt16(m_sl);
            ((dynamic)f).WriteByte(m_jb);
            m_zj.Write(f);
        }
        public static SlotEntry Read(object f)
        {
            var cl = new SlotEntry();
            cl.m_sl = ((dynamic)f).ReadUInt16();
            // The byte is restored unmasked, so the flag bit round-trips through Write and Read.
            cl.m_jb = ((dynamic)f).ReadByte();
            cl.m_zj = ZJ.Read(f);
            return cl;
        }
    }

    //
    // 摘要:
    //     预应力钢绞线
    public struct SlotCode
    {
        public JB Kind;
        //
        // 摘要:
        //     钢绞线直径
        public ZJ Area;
        /// <summary>
        /// Bit 15 is set when no N prefix was matched, bit 14 is set when the parsed count is zero,
        /// and bits 0–13 hold the count.
        /// </summary>
        private ushort m_jj;
        internal static string ParsePattern;

        static SlotCode()
        {
            // Adds an optional N prefix and one of YJ, YL or L, then a count placed either after
            // or before an A or R letter, then type and diameter. The trailing R part is matched
            // but not captured.
            SlotCode.ParsePattern = "(?<=[，；;,]|^)" + Text.Boundary(Text.Value + Text.OptWhiteSpace + "[UuＵｕ]") + Text.OptWhiteSpace + "(?<isN>[NnＮｎ]?)(?i:(YJ|YL|L))" + Text.OptWhiteSpace + "(?:(?<isJJ>[ARar])" + Text.OptWhiteSpace + "(?<sl>\\d+)|(?<sl>\\d+)[ARar])" + Text.OptWhiteSpace + "(?i:(?<type>[ABab][ⅡⅢⅣⅤ]))" + Text.OptWhiteSpace + "(?<dia>" + Text.Value + ")(?:[RrＲｒ]" + Text.Value + ")?";
        }

        public static SlotCode? Extract(ref string v, bool del=false)
        {
            System.Text.RegularExpressions.GroupCollection groups = Text.GetGroups(ref v, ParsePattern, del);
            if (groups == null)
                return null;
            // Worked case with no N prefix and sl "4": num becomes 1, shifts to 2, stays 2 because
            // the count is nonzero, and 2<<14 | 4 gives 0x8004. That reads back as IsNegative
            // true, IsCounted false and Slot 4.
            ushort num = (ushort)((groups["isN"].Value.ToLower() == "") ? 1 : 0);
            num = (ushort)(num << 1);
            ushort count = (ushort)Text.Val(groups["sl"].Value);
            num = (ushort)(num | ((count != 0) ? 0 : 1));
            if (count == 0)
            {
                count = (ushort)Text.Val(groups["sl"].Value);
            }
            // Counts above 16383 are cut to their low 14 bits so they cannot spill into the two
            // flag bits.
            count = (ushort)(count & 0x3FFF);
            num = (ushort)(num << 14 | count);
            var yaoJin = new SlotCode();
            yaoJin.Kind = (JB)groups["type"].Value;
            yaoJin.Area = (ZJ)groups["dia"].Value;
            yaoJin.m_jj = num;
            return yaoJin;
        }
        public bool IsNegative
        {
            get
            {
                return (m_jj >> 15) > 0;
            }
        }
        public bool IsCounted
        {
            get
            {
                return ((m_jj >> 14) & 1) > 0;
            }

        }

        public int Slot
        {
            get
            {
                // When bit 14 is set Slot reports zero, while Count still returns the low 14 bits.
                if (IsCounted)
                    return 0;
                return m_jj & 0x3FFF;
            }
        }

        public int Count
        {
            get
            {
                return m_jj & 0x3FFF;
            }
        }

        public override string ToString()
        {
            if (Area.IsZero)
                return "";
            // The prefix is YL when bit 15 is set and L otherwise. The slot number follows only
            // when bit 14 is clear, and J with the count is appended only when it is set.
            string text = "YL";
            if (!IsNegative)
                text = "L";
            if (!IsCounted)
                text = text + Slot;
            text = text + Kind + Area;
            if (IsCounted)
                text = text + "J" + Count;
            return text;
        }
        public string RepString()
        {
            if (Area.IsZero)
                return "";
            string text = "YL";
            if (!IsNegative)
                text = "L";
            if (!IsCounted)
                text = text + Slot;
            text = text + Kind.RepString + Area;
            if (IsCounted)
                text = text + "J" + Count;
            return text;
        }
        public void Write(object f)
        {
            // Kind, diameter, then the packed value; Read must consume them in this order.
            Kind.Write(f);
            Area.Write(f);
            ((dynamic)f).WriteUInt16(m_jj);
        }

        public static SlotCode Read(object f)
        {
            SlotCode yaoJin = default(SlotCode);
            yaoJin.Kind = JB.Read(f);
            yaoJin.Area = ZJ.Read(f);
            yaoJin.m_jj = ((dynamic)f).ReadUInt16();
            return yaoJin;
        }
    }
}
