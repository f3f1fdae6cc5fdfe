/*
 * Holds one beam bar specification packed into three fields: a byte with Kind in its low four bits
 * and Cover minus 2 in its high four bits, a ZJ value exposed as Spacing, and a uint with Count1
 * in its low 16 bits and Count2 in its high 16 bits. Extract parses text with ExtractPattern
 * through Text.GetGroups and passes the groups to the JB/ZJ constructor. ToString and RepString
 * format the fields back into text. Write and Read stream the three fields in the same order.
 */
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Earth.Steel;
using Grand;

namespace Earth.Beam
{
	// 梁筋定义 
	public struct BarSpec
	{
		byte			m_jb;	// 钢筋级别
		ZJ			m_zj;	// 钢筋直径
		uint			m_jj;	// 钢筋根数

		/// <summary>
		/// The named group B captures the separator character (C, :, - or _), not the optional
		/// leading B, and Extract casts that separator text to JB.
		/// </summary>
		internal static string ExtractPattern = @"\s*((B?)\s*(?<jj1>\d+)\s*(?<B>C|:|-|_)\s*(?<zj>\d+(\.\d+)?))(/(?<jj2>\d+))?(@(?<zi>\d+))?";

		public BarSpec(int jb, float zj, int jj1, int jj2, int zi) {
			// Cover is stored as zi minus 2, clamped to 0..15, so it reads back in the range
			// 2..17; for example, zi 25 becomes 23, is clamped to 15 and reads back as 17.
			zi -= 2;
			if (zi > 15) {
				zi = 15;
			}
			if (zi < 0) {
				zi = 0;
			}
			m_jb = (byte)((jb & 0xF) | ((zi & 0xF) << 4));
			m_zj = (ZJ)zj;
			// Only the low 16 bits of each count are kept, with jj1 in the low half and jj2 in the
			// high half.
			m_jj = (uint)((jj1 & 0xFFFF) | ((jj2 & 0xFFFF) << 16));
		}

		public BarSpec(JB jb, ZJ zj, int jj1, int jj2, int zi) {
			zi -= 2;
			if (zi > 15) {
				zi = 15;
			}
			if (zi < 0) {
				zi = 0;
			}
			int v = (int)jb;
			m_jb = (byte)((v & 0xF) | ((zi & 0xF) << 4));
			m_zj = zj;
			m_jj = (uint)((jj1 & 0xFFFF) | ((jj2 & 0xFFFF) << 16));
		}

		public static BarSpec? Extract(ref string v, bool del = false) {
			GroupCollection gs = Text.GetGroups(ref v, ExtractPattern, del);
			if (gs == null) {
				return null;
			}

			return new BarSpec(	(JB)gs["B"].Value,
								(ZJ)(float)Text.Val(gs["zj"].Value),
								(int)Text.Val(gs["jj1"].Value),
								(int)Text.Val(gs["jj2"].Value),
								(int)Text.Val(gs["zi"].Value)
								);
		}

		public JB Kind {
			get {
				int v = (m_jb & 0xF);
				return (JB)v;
			}
			set {
				m_jb = (byte)(m_jb & 0xF0);
				int v = (int)value;
				m_jb = (byte)(m_jb | (v & 0xF));
			}
		}

		public ZJ Spacing {
			get {
				return m_zj;
			}
			set {
				m_zj = value;
			}
		}

		public int Count1 {
			get {
				return (int)(m_jj & 0xFFFF);
			}
			set {
				m_jj = (m_jj & 0xFFFF0000);
				uint v = (uint)(value & 0xFFFF);
				// Setting Count1 to 0, or to the current Count2 value, also clears Count2, so this
				// setter never leaves both halves holding the same value.
				if (v == 0 || v == (m_jj >> 16)) {
					m_jj = v;
				} else {
					m_jj = m_jj | v;
				}
			}
		}

		public int Count2 {
			get {
				return (int)(m_jj >> 16);
			}
			set {
				m_jj = (m_jj & 0xFFFF);
				uint v = (uint)(value & 0xFFFF);
				// Count2 stays 0 when the new value is 0 or equals Count1.
				if (v != 0 && v != m_jj) {
					m_jj = m_jj | (v << 16);
				}
			}
		}

		/// <summary>
		/// 钢筋到梁外皮的距离基数
		/// 实际意义取决于不同的梁类型
		/// </summary>
		public int Cover {
			get {
				int vv = (m_jb >> 4);
				return vv + 2;
			}
			set {
				value -= 2;
				if (value > 15) {
					value = 15;
				}
				if (value < 0) {
					value = 0;
				}
				m_jb = (byte)(m_jb & 0xF);
				m_jb = (byte)(m_jb | ((byte)(value) << 4));
			}
		}

		private string tostring(ref string t) {
			t = t + Spacing.ToString() + "C" + Count1;
			if (Count2>0) {
				t = t + "+" + Count2;
			}
			t = t + "@" + Cover;
			return t;
		}

		public override string ToString() {
			// A zero Spacing or Count1 gives an empty string; otherwise Count1 4, Count2 2 and
			// Cover 3 produce Kind and Spacing text followed by C4+2@3.
			if (Spacing == 0 || Count1 == 0) {
				return "";
			}

			string t = Kind.ToString();
			tostring(ref t);
			return t;
		}

		public string RepString() {
			if (Spacing == 0 || Count1 == 0) {
				return "";
			}
			// Uses the same layout as ToString but starts with Kind.RepString.
			string t = Kind.RepString;
			tostring(ref t);
			return t;
		}

		/// <summary>
		/// Field order byte, ZJ, uint must match Read.
		/// </summary>
		public void Write(object f) {
			// 写入jb
			((dynamic)f).Write(m_jb);
			m_zj.Write(f);
			((dynamic)f).Write(m_jj);
		}

		public static BarSpec Read(object f) {
			BarSpec t = new BarSpec();
			// Must stay in step with Write; raw fields are assigned directly, so no clamping
			// applies here.
			t.m_jb = (byte)(((dynamic)f).ReadByte());
			t.m_zj = ZJ.Read(f);
			t.m_jj = (uint)(((dynamic)f).ReadUInt32());
			return t;
		}
	}
}
