/*
 * Stores named settings in memory and persists them to a UTF-16 text file as one parenthesized
 * group per entry. PropertyValue owns the dictionary: its path constructor reads the file through
 * Analysis.Read, which tokenizes with an LBuilder cursor and passes each group's items to
 * PropertyValue.Add. Save writes a (Version n) header and then has each SettingsValue append its
 * own group. A group holds the key, a numeric type code and the value, where the code is the
 * TypeCode number for a scalar or that number plus 20 for a list. The modification counter kept by
 * SetValue decides whether Save writes at all.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Grand
{
    /// <summary>
    /// Holds one setting's declared type and value. The declared type, not the runtime value, picks
    /// the text form and the type code written, and GetValue matches requests against it.
    /// </summary>
    internal class SettingsValue
    {
        internal Type PType;
        internal object Value;

        public SettingsValue(Type t,object v)
        {
            PType = t;
            // Boolean settings read from the file arrive as bare words such as True, since ToText
            // writes booleans that way, or as numbers, so they are converted to bool here. Any
            // other type keeps the value as given.
            if (Type.GetTypeCode(t) == TypeCode.Boolean) v = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(v);
            Value = v;
        }

        /// <summary>
        /// Formats with the invariant culture so the decimal separator is a point whatever the
        /// machine culture. Floats and doubles within decimal range go through decimal to print
        /// plain digits, e.g. 0.00001 instead of 1E-05, which ReadNumber would split into 1 and a
        /// word. Larger magnitudes keep the double form.
        /// </summary>
        private static string ToText(object v)
        {
            if (v is double || v is float)
            {
                double d = Convert.ToDouble(v);
                if (Math.Abs(d) < (double)decimal.MaxValue)
                    return ((decimal)d).ToString(System.Globalization.CultureInfo.InvariantCulture);
            }
            return Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Writes one scalar or list element preceded by a space. Strings are quoted, and each
        /// embedded quote or backslash gets a backslash that ReadString removes: a"b\ is written
        /// as "a\"b\\". Other type codes write only the space.
        /// </summary>
        private void InString(int t, StringBuilder bf, object v)
        {
            bf.Append(' ');
            if (t >= (int)TypeCode.Boolean && t <= (int)TypeCode.Double)
            {
                bf.Append(ToText(v));
                return;
            }
            if (t == (int)TypeCode.String)
            {
                bf.Append('\"');
                string str = v.ToString();
                if (str != "")
                {
                    for (int i = 0; i < str.Length; i++)
                    {
                        if (str[i] == '\"' || str[i] == '\\') bf.Append('\\');
                        bf.Append(str[i]);
                    }
                }
                bf.Append('\"');
                return;
            }
        }

        /// <summary>
        /// Appends one group such as (Width 9 5) for an int, (Name 18 "a") for a string or (Sizes
        /// 29 1 2 3) for an int list. A null value, an empty list, a list whose first element is
        /// neither Boolean-to-Double nor string, and every other type write nothing, so such
        /// settings are absent from the file. Keys are written unquoted, so only keys free of
        /// spaces and parentheses read back under the same name.
        /// </summary>
        public void InString(string key, StringBuilder bf)
        {
            if (Value == null) return;
            int ty = (int)Type.GetTypeCode(PType);
            if (ty >= (int)TypeCode.Boolean && ty <= (int)TypeCode.Double)
            {
                bf.Append("\r\n(");
                bf.Append(key);
                bf.Append(' ');
                bf.Append(ty.ToString());
                bf.Append(' ');
                bf.Append(ToText(Value));
                bf.Append(')');
                return;
            }
            if (ty == (int)TypeCode.String)
            {
                bf.Append("\r\n(");
                bf.Append(key);
                bf.Append(' ');
                bf.Append(ty.ToString());
                InString(ty, bf, Value);
                bf.Append(')');
                return;
            }
            if (ty == (int)TypeCode.Object)
            {
                if (Value is System.Collections.IList)
                {
                    System.Collections.IList ls = (System.Collections.IList)Value;
                    if (ls.Count > 0)
                    {
                        // The element code comes from the first element's runtime type and is used
                        // for the whole list. Adding 20 lets Add tell a list from a scalar.
                        ty = (int)Type.GetTypeCode(ls[0].GetType());
                        if ((ty > (int)TypeCode.DBNull && ty < (int)TypeCode.Decimal) || ty == (int)TypeCode.String)
                        {
                            bf.Append("\r\n(");
                            bf.Append(key);
                            bf.Append(' ');
                            bf.Append((ty + 20).ToString());
                            foreach (object v in ls)
                            {
                                InString(ty, bf, v);
                            }
                            bf.Append(')');
                        }
                    }
                }
                return;
            }
        }

        /// <summary>
        /// Lets SetValue skip writes that change nothing. It returns true for equal type and equal
        /// value, or, for lists, equal length and pairwise-Equals elements. A type mismatch such as
        /// int against long, or a type outside these kinds, returns false, so storing it counts as
        /// a change.
        /// </summary>
        public bool Alike(Type tp, object v)
        {
            if (tp != PType) return false;
            int ty = (int)Type.GetTypeCode(PType);
            if ((ty >= (int)TypeCode.Boolean && ty <= (int)TypeCode.Double) || ty == (int)TypeCode.String) return object.Equals(Value, v);
            if (ty == (int)TypeCode.Object)
            {
                if (Value is System.Collections.IList)
                {
                    System.Collections.IList a = (System.Collections.IList)Value;
                    // The cast needs no check because PType matched above, so v has the same list
                    // type as Value.
                    System.Collections.IList b = (System.Collections.IList)v;
                    if (a.Count == b.Count)
                    {
                        for (int i = 0; i < a.Count; i++)
                        {
                            if (!a[i].Equals(b[i])) return false;
                        }
                        return true;
                    }
                }
            }
            return false;
        }
    }

    public class PropertyValue
    {
        /// <summary>
        /// Key to setting map. It is replaced by an empty one when loading fails.
        /// </summary>
        private Dictionary<string, SettingsValue> m_sett = new Dictionary<string,SettingsValue>();
        private string m_Path = "";
        /// <summary>
        /// Count of changes since loading or the last save. Save writes only when it is non-zero or
        /// the version differs.
        /// </summary>
        private int m_modify = 0;
        /// <summary>
        /// Version read from the file's (Version n) group, or 0 when the file has none.
        /// </summary>
        private int m_version = 0;

        internal PropertyValue(){}

        /// <summary>
        /// A missing file leaves an empty store bound to the path, so the first Save creates it.
        /// The file is read as UTF-16, matching what Save writes.
        /// </summary>
        public PropertyValue(string path)
        {
            m_Path = path;
            if (!System.IO.File.Exists(path)) return;

            string txt = "";
            using (System.IO.StreamReader fs = new System.IO.StreamReader(path, Encoding.Unicode))
            {
                txt = fs.ReadToEnd();
            }
            try
            {
                Analysis.Read(this, txt);
            }
            catch
            {
                m_sett = new Dictionary<string, SettingsValue>();
                m_modify = 1;
            }
        }

        /// <summary>
        /// Returns the default unless the stored declared type is exactly T, so an int setting
        /// asked for as long gives the default. ChangeType covers a double setting whose file text
        /// was 5, which ReadNumber returns as an int: GetValue&lt;double&gt; yields 5.0. Lists come
        /// back from the file as arrays, so after a reload a setting stored as List&lt;int&gt; is
        /// read with T = int[].
        /// </summary>
        public T GetValue<T>(string n, T defaultValue = default(T))
        {
            if (!m_sett.ContainsKey(n)) return defaultValue;
            object v = m_sett[n].Value;
            if (v == null || m_sett[n].PType != typeof(T)) return defaultValue;
            return (T)Convert.ChangeType(v, typeof(T)); ;
        }

        public void SetValue<T>(string key, T value)
        {
            // For an existing key, a value equal per Alike returns without counting. Anything else
            // replaces the entry and increments the modification count.
            if (m_sett.ContainsKey(key))
            {
                if (value == null)
                    m_sett.Remove(key);
                else if (m_sett[key].Alike(typeof(T), value)) return;

                m_sett[key] = new SettingsValue(typeof(T), value);
                m_modify++;
            }
            else
            {
                if (value != null)
                {
                    // A new key is accepted for T from Boolean through Double, string, or a
                    // reference type (TypeCode.Object). A list must also be non-empty, with a
                    // first element of one of those kinds. Decimal, DateTime and empty lists are
                    // ignored without error. Accepted objects that are not such lists stay in
                    // memory only, because InString writes nothing for them.
                    int ty = (int)Type.GetTypeCode(typeof(T));
                    if (ty == (int)TypeCode.Object && value is System.Collections.IList)
                    {
                        System.Collections.IList ls = (System.Collections.IList)value;
                        if (ls.Count == 0) return;
                        int st = (int)Type.GetTypeCode(ls[0].GetType());
                        if ((st < (int)TypeCode.Boolean || st > (int)TypeCode.Double) && 
                            st != (int)TypeCode.String && st != (int)TypeCode.Object) return;
                    }
                    if ((ty < (int)TypeCode.Boolean || ty > (int)TypeCode.Double) && 
                        ty != (int)TypeCode.String && ty != (int)TypeCode.Object) return;
                    m_sett.Add(key, new SettingsValue(typeof(T), value));
                    m_modify++;
                }
            }
        }

        /// <summary>
        /// Indexed by TypeCode number, so a code read from the file maps back to a type: 9 gives
        /// int, 14 double and 18 string. A list code such as 29 uses entry 9. Index 0 is null, and
        /// entry 17 matches no TypeCode.
        /// </summary>
        internal static readonly Type[] Types = {null, typeof(object), typeof(DBNull),
            typeof(bool), typeof(char), typeof(sbyte),typeof(byte),typeof(short),
            typeof(ushort),typeof(int),typeof(uint),typeof(long),typeof(ulong),
            typeof(float),typeof(double),typeof(decimal),typeof(DateTime),typeof(object),
            typeof(string)};

        private object Create(Type t)
        {
            int ty = (int)Type.GetTypeCode(t);
            if (ty > (int)TypeCode.DBNull && ty < (int)TypeCode.Decimal)
                return Activator.CreateInstance(t);
            if (ty == (int)TypeCode.String)
                return "";
            return null;
        }

        /// <summary>
        /// Receives the items of one parenthesized group in order. A two-item group named version,
        /// in any letter case, sets the version. Other groups need a string key, an int code and at
        /// least one value, and a key already present keeps its first value.
        /// </summary>
        internal void Add(List<object> dt)
        {
            if (dt == null) return;
            if (dt.Count == 2)
            {
                if(dt[0] is string&&dt[1] is int && ((string)dt[0]).ToLower()=="version")
                    m_version = (int)dt[1];
                return;
            }
            else if (dt.Count < 3) return;
            if (!(dt[0] is string) || !(dt[1] is int) || m_sett.ContainsKey((string)dt[0])) return;

            int ty = (int)dt[1];
            // For list codes each remaining item is converted to the element type, so (Sizes 29 1
            // 2 3) becomes int[] {1, 2, 3} with declared type int[]. A code beyond the table
            // throws, and the constructor turns that into a reset.
            if (ty > 20)
            {
                Array ls = Array.CreateInstance(Types[ty - 20], dt.Count - 2);
                for (int i = 2; i < dt.Count; i++)
                {
                    ls.SetValue(Convert.ChangeType(dt[i], Types[ty - 20], System.Globalization.CultureInfo.InvariantCulture), i - 2);
                }
                m_sett.Add((string)dt[0], new SettingsValue(ls.GetType(), ls));
            }
            else
            {
                // Scalars use only the first value, and extra items are ignored.
                m_sett.Add((string)dt[0], new SettingsValue(Types[ty], dt[2]));
            }
        }

        public int Version
        {
            get { return m_version; }
        }

        /// <summary>
        /// Writes nothing when no change was counted and the version is unchanged. Otherwise the
        /// whole file is rewritten in UTF-16. For example, Save(3) with one int setting Width = 5
        /// writes (Version 3), a CRLF, then (Width 9 5).
        /// </summary>
        public void Save(int version)
        {
            if (m_modify == 0 && version == m_version) return;
            m_version = version;
            StringBuilder bf = new StringBuilder(50);
            bf.Append(string.Format("(Version {0})", version));
            foreach (KeyValuePair<string, SettingsValue> k in m_sett)
            {
                k.Value.InString(k.Key, bf);
            }
            if (bf.Length == 0) return;
            using (System.IO.StreamWriter sr = new System.IO.StreamWriter(m_Path, false, Encoding.Unicode))
            {
                sr.Write(bf.ToString());
            }
            m_modify = 0;
        }
    }

    internal static class Analysis
    {
        /// <summary>
        /// Walks the text once. Spaces, CR and LF between items are skipped, "(" opens a group,
        /// items are collected into it, and ")" hands it to PropertyValue.Add. Groups cannot nest,
        /// an item outside a group throws, and a group still open at the end of the text is
        /// dropped. Errors are ArithmeticException carrying the cursor position.
        /// </summary>
        internal static void Read(PropertyValue sett,string txt)
        {
            LBuilder t = new LBuilder(txt);
            
            List<object> ls = null;
            bool opInfo = false;
            while (t.GetChar() > '\0')
            {
                if (t.GetChar() == ' '|| t.GetChar() == '\r'|| t.GetChar() =='\n')
                {
                    t.ReadChar();
                }
                else if (t.GetChar() == '(')
                {
                    if (opInfo) throw new ArithmeticException("有多余的括号:" + t.Ptr);
                    opInfo = true;
                    t.ReadChar();
                    ls = new List<object>(3);
                }
                else if (t.GetChar() == ')')
                {
                    if (!opInfo) throw new ArithmeticException("有多余的括号:" + t.Ptr);
                    opInfo = false;
                    t.ReadChar();
                    sett.Add(ls);
                    ls = null;
                }
                else
                {
                    // For non-space input each reader consumes at least one character, which keeps
                    // this loop advancing.
                    object v = Read(t);
                    if (v != null)
                    {
                        if (ls == null) throw new ArithmeticException("未知数据:" + t.Ptr);
                        ls.Add(v);
                    }
                }
            }
        }

        /// <summary>
        /// Chooses the item kind from its first character: a digit or sign starts a number, a quote
        /// a string, and anything else a bare word such as True.
        /// </summary>
        private static object Read(LBuilder n)
        {
            char a = n.GetChar();
            if (char.IsNumber(a) || a == '+' || a == '-')
                return ReadNumber(n);
            if (a == ' ') return null;
            if (a == '"')
                return ReadString(n);
            return ReadAlpha(n);
        }

        /// <summary>
        /// Returns int when there are no digits after the point (long or double when it does not
        /// fit), otherwise double. A sign not
        /// followed by a digit is read as a bare word, such as -x.
        /// </summary>
        private static object ReadNumber(LBuilder n)
        {
            // Integer and fraction digits accumulate separately in decimal, with vl counting
            // fraction digits. For -12.50 that gives v0 = 12, v1 = 50 and vl = 2, then 12 + 50 ×
            // 10^-2 = 12.5, negated to -12.5.
            decimal v0 = 0;
            decimal v1 = 0;
            int vl = 0;
            bool num = false;
            bool op = false;
            if ((n.GetChar() == '+' || n.GetChar() == '-'))
            {
                if (n.GetChar() == '-') op = true;
                if (!char.IsNumber(n.GetChar(1)))
                    return ReadAlpha(n);
                n.ReadChar();
            }
            while (n.GetChar() > '\0')
            {
                if (n.GetChar() == '.')
                {
                    if (num) throw new ArithmeticException("未知字符:" + n.Ptr);
                    num = true;
                }
                else
                {
                    int v = n.GetChar() - '0';
                    if(num)
                    {
                        v1 = v1 * 10 + v;
                        vl++;
                    }
                    else
                    {
                        v0 = v0 * 10 + v;
                    }
                }
                n.ReadChar();
                // The number ends at the first character that is neither a digit nor a point, so
                // 12abc yields 12 and leaves abc as the next item.
                if (!(char.IsNumber(n.GetChar()) || n.GetChar() == '.')) break;
            }
            // A trailing point with no digits, as in 12., still gives int 12. A value such as
            // 3000000000 exceeds int and is returned as long.
            if (vl == 0)
            {
                if (op) v0 = -v0;
                if (v0 >= int.MinValue && v0 <= int.MaxValue) return (int)v0;
                if (v0 >= long.MinValue && v0 <= long.MaxValue) return (long)v0;
                return (double)v0;
            }
            else
            {
                double v = (double)v0;
                v += (double)v1 * Math.Pow(10, -vl);
                return op ? -v : v;
            }
        }

        /// <summary>
        /// Takes the first character unconditionally, then continues up to a space, a parenthesis
        /// or the end. Quotes inside a word are kept literally.
        /// </summary>
        private static object ReadAlpha(LBuilder n)
        {
            StringBuilder bf = new StringBuilder(5);
            bf.Append(n.ReadChar());
            while (n.GetChar() > '\0' && n.GetChar() != ' ' && 
                n.GetChar() != '(' && n.GetChar() != ')')
            {
                bf.Append(n.ReadChar());
            }
            return bf.ToString();
        }

        /// <summary>
        /// Skips the opening quote and stops at the first quote that no backslash escapes. A
        /// backslash before a quote or a backslash is dropped, so "a\"b\\" yields a"b\; any other
        /// backslash is kept, as in "C:\a". A missing closing quote throws.
        /// </summary>
        private static object ReadString(LBuilder n)
        {
            StringBuilder bf = new StringBuilder(5);
            n.ReadChar();
            while (n.GetChar() > '\0')
            {
                if (n.GetChar() == '\"') break;
                if (n.GetChar() == '\\' && (n.GetChar(1) == '\"' || n.GetChar(1) == '\\')) n.ReadChar();
                bf.Append(n.ReadChar());
            }
            if (n.GetChar() != '"') throw new ArithmeticException("字符串没有引号:" + n.Ptr);
            n.ReadChar();
            return bf.ToString();
        }
    }

    /// <summary>
    /// Cursor over the text; reading or peeking past the end returns '\0' instead of throwing.
    /// GetChar(i) peeks i characters ahead; a negative i must not reach before the start.
    /// </summary>
    internal class LBuilder
    {
        System.Text.StringBuilder Text;

        /// <summary>
        /// Index of the next character to read. The parser reports it in its error messages.
        /// </summary>
        internal int Ptr;

        public LBuilder(string txt)
        {
            Text = new StringBuilder(txt);
        }

        public char GetChar()
        {
            if (Ptr >= Text.Length) return '\0';
            return Text[Ptr];
        }

        public char GetChar(int i)
        {
            i +=Ptr;
            if (i >= Text.Length) return '\0';
            return Text[i];
        }

        public char ReadChar()
        {
            if (Ptr >= Text.Length) return '\0';
            return Text[Ptr++];
        }
    }
}
