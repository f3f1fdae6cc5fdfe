/*
 * Stores a section as a ushort width and a uint whose low 16 bits hold Height and whose high 16
 * bits hold an optional Height2. Extract parses width, a separator (X, x, colon or *), height and
 * an optional second height. ToString prints width*height, adding +Height2 when it is set. Write
 * and Read stream the width and then the packed height.
 */
using System.Text.RegularExpressions;
using Grand;

namespace Earth.Beam
{
	public struct JieMian
	{
		ushort	m_width;
		uint	m_heigth;

		internal static string ExtractPattern = @"^\s*(\d+)\s*(X|x|:|：|\*)\s*(\d+)(;|；|＋|\+|,|，|X|x)?(\d+)?";

		public JieMian(int w, int h, int h2 = 0) {
			m_width = (ushort)w;
			m_heigth = (uint)h;
			// h2 is stored only when positive; for example, (300, 600, 500) stores 600 | (500 <<
			// 16).
			if (h2>0) {
				m_heigth |= (uint)(h2 << 16);
			}
		}

		public static JieMian? Extract(ref string v, bool del = false) {
			System.Text.RegularExpressions.GroupCollection gc = Text.GetGroups(ref v, ExtractPattern, del);
			if (gc == null) {
				return null;
			}

			return new JieMian(	(int)Text.Val(gc[1].Value),
								(int)Text.Val(gc[3].Value),
								(int)Text.Val(gc[5].Value));
		}

		public int Width {
			get {
				return m_width;
			}
			set {
				m_width = (ushort)value;
			}
		}

		public int Height {
			get {
				return (int)(m_heigth & 0xFFFF);
			}
			set {
				uint v = (uint)value;
				v = v & 0xFFFF;
				// Setting Height to 0 also clears Height2.
				if (v == 0) {
					m_heigth = 0;
					return;
				}
				m_heigth = (m_heigth & 0xFFFF0000);
				m_heigth = m_heigth | v;
			}
		}

		public int Height2 {
			get {
				return (int)(m_heigth >> 16);
			}
			set {
				uint v = (uint)value;
				v = v & 0xFFFF;
				m_heigth = (m_heigth & 0xFFFF);
				// When the new Height2 equals Height, the high half is left cleared.
				if (v == m_heigth) {
					return;
				}
				m_heigth = m_heigth | (v << 16);
			}
		}

		public bool isErr {
			get {

				// True when the width is 0 or both heights are 0, which makes ToString return an
				// empty string.
				return m_width == 0 || m_heigth == 0;
			}
		}

		public override string ToString() {
			if (isErr) {
				return "";
			}

			string str = m_width.ToString() + "*" + Height;
			if (Height2 > 0) {
				str = str + "+" + Height2.ToString();
			}
			return str;
		}

		public void Write(object f) {
			((dynamic)f).Write(m_width);
			((dynamic)f).Write(m_heigth);
		}

		public static JieMian Read(object f) {
			JieMian t = new JieMian();
			t.m_width = (ushort)(((dynamic)f).ReadUShort());
			t.m_heigth = (uint)(((dynamic)f).ReadUInt32());
			return t;
		}
	}
}
