/*
 * Provides text helpers and a small formula evaluator. Text has static routines that pull numbers
 * out of free text, apply regular expressions with optional removal of the match, compare strings
 * with digit runs ordered by value, place a decimal point into digit strings, and split or join
 * text. Exp evaluates arithmetic by recursive descent over a TokenReader. It resolves a bare name
 * against its variable table; a name followed by a parenthesis goes to public static System.Math
 * methods and then to Exp's own non-public methods through reflection. Variables are added before
 * a formula is evaluated.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Grand
{
    public static class Text
    {
        /// <summary>
        /// 将代表数字的文本转变成浮点数
        /// </summary>
        /// <param name="v"></param>
        /// <returns></returns>
        public static double Val(this string v)
        {
            return Microsoft.VisualBasic.Conversion.Val(v);
        }

        /// <summary>
        /// Reads a whole number, with an optional sign, starting at i, and leaves i after it; null
        /// (and i unmoved) when no digit is there.
        /// </summary>
        public static int? ReadInt(string v, ref int i)
        {
            int j = i;
            if (j < v.Length && (v[j] == '+' || v[j] == '-')) j++;
            int k = j;
            while (k < v.Length && char.IsDigit(v[k])) k++;
            if (k == j) return null;
            // Parses from i so the sign is included: in "x-42y" with i = 1 the result is -42 and i
            // becomes 4. A run beyond int range makes int.Parse throw OverflowException.
            int r = int.Parse(v.Substring(i, k - i));
            i = k;
            return r;
        }

        /// <summary>
        /// 将匹配到的放在Group中，参数del指是否删除匹配到的部分，删除完会修改参数中的v，并返回Group
        /// </summary>
        /// <param name="v"></param>
        /// <param name="num"></param>
        /// <param name="del"></param>
        /// <returns></returns>
        public static GroupCollection GetGroups(ref string v, string num, bool del = false)
        {
            if (v == null || v.Length == 0) return null;
            if (Regex.IsMatch(v, num))
            {
                Match m = Regex.Match(v, num);
                if (del) v = new Regex(num).Replace(v, "\n", 1);
                return m.Groups;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// 数值的Regex文字，如"12"或"12.5"
        /// </summary>
        public static readonly string Value = @"\d+(?:\.\d+)?";

        /// <summary>
        /// 可有可无的空白
        /// </summary>
        public static readonly string OptWhiteSpace = @"\s*";

        /// <summary>
        /// A leading piece of a pattern that may stand or be absent: "(?:" + p + ")?".
        /// </summary>
        public static string Boundary(string p)
        {
            return "(?:" + p + ")?";
        }

        /// <summary>
        /// Same as GetGroups but returns the whole Match. Null, empty or non-matching input gives
        /// null.
        /// </summary>
        public static Match GetMatch(ref string v, string num, bool del = false)
        {
            if (v == null || v.Length == 0) return null;
            if (Regex.IsMatch(v, num))
            {
                Match m = Regex.Match(v, num);
                if (del) v = new Regex(num).Replace(v, "\n", 1);
                return m;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// 将文中所有数字转化为整数返回整数列表
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static List<int> ToIntS(this string s)
        {
            List<int> s1 = new List<int>();

            const string num="\\d+";
            if (s == null || s.Trim()=="") return s1;

            while (Regex.IsMatch(s, num))
            {
                Match m = Regex.Match(s, num);
                s1.Add((int)m.Value.Val());
                s = new Regex(num).Replace(s, " ", 1);
            }
            return s1;
        }

        /// <summary>
        /// 将文中的数字转换成类型T
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="txt"></param>
        /// <returns></returns>
        public static List<T> ToArray<T>(string txt) where T : IConvertible
        {
            List<T> ls = new List<T>();
            int t = 0;
            while (t < txt.Length)
            {
                while (t < txt.Length && !char.IsNumber(txt[t]))
                {
                    t++;
                }
                if (t < txt.Length)
                {
                    double v = Read_Text_Val(txt, ref t);
                    IConvertible ic=(IConvertible)v;
                    T i = (T)ic.ToType(typeof(T), null);
                    ls.Add(i);
                }
            }
            return ls;
        }

        /// <summary>
        /// 将文中的数字转换成浮点数
        /// </summary>
        /// <param name="txt"></param>
        /// <param name="start"></param>
        /// <returns></returns>
        private static double Read_Text_Val(string txt, ref int start)
        {
            int v = txt[start++] - '0';
            char c;
            int v1 = 0;
            bool num = false;
            int v1_c = 0;
            while (start < txt.Length)
            {
                c = txt[start];
                if (c == '.')
                {
                    num = true;
                    break;
                }
                if (!char.IsNumber(c))
                    break;
                v = v * 10 + (txt[start] - '0');
                start++;
            }
            if (num)
            {
                start++;
                while (start < txt.Length)
                {
                    c = txt[start];
                    if (!char.IsNumber(c))
                        break;
                    v1 = v1 * 10 + (txt[start] - '0');
                    v1_c++;
                    start++;
                }
                if(v1_c==0) start--;
            }

            // A zero fraction such as 3.00 returns the integer part unchanged.
            if (v1_c == 0 || v1 == 0)
                return v;
            return v + v1 * Math.Pow(10, -v1_c);
        }

        /// <summary>
        /// 返回链接后的文本
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="separator"></param>
        /// <param name="values"></param>
        /// <returns></returns>
        public static string Join<T>(string separator, IList<T> values)
        {
            // Reject null arguments.
            if (values == null) throw new ArgumentNullException("value");

            // For empty lists, return the empty string.
            if (values.Count == 0 || values[0] == null) return string.Empty;

            // If the specified separator is null, use the empty string.
            if (separator == null) separator = string.Empty;

            StringBuilder builder = new StringBuilder();

            // Add the first element without a separator.
            string s;
            s = values[0].ToString();
            if (s != null) builder.Append(s);

            // Add the remaining elements with a separator.
            for (int i = 1; i < values.Count; i++)
            {
                builder.Append(separator);

                // A null element adds nothing but still gets its separator: ["a", null, "b"] with
                // "," gives "a,,b".
                if (values[i] != null)
                {
                    s = values[i].ToString();
                    if (s != null) builder.Append(s);
                }
            }
            return builder.ToString();
        }

        /// <summary>
        /// 分开文本
        /// </summary>
        /// <param name="text"></param>
        /// <param name="separator"></param>
        /// <param name="step"></param>
        /// <returns></returns>
        public static string[] Split(string text, char separator, int step = 1)
        {
            if (step < 1) step = 1;

            string[] strs = new string[text.Length];
            int i;
            int sti = 0;
            int j = 0;
            int sp = step;
            for (i = 0; i < text.Length && j < text.Length; i++)
            {
                if (text[i] == separator)
                {
                    sp--;
                    if (sp == 0)
                    {
                        sp = step;
                        strs[j++] = text.Substring(sti, i-sti);
                        sti = i + 1;
                    }
                }
            }
            if(i>sti)
                strs[j++] = text.Substring(sti, i - sti);
            if (j == 0)
                return null;
            Array.Resize(ref strs, j);
            return strs;
        }

        /// <summary>
        /// 生成TextBuilder
        /// </summary>
        /// <param name="t"></param>
        /// <returns></returns>
        private static List<uint> NewBuilder(string t)
        {
            List<uint> ls = new List<uint>(t.Length);
            for (int i = 0; i < t.Length; i++)
            {
                if (char.IsNumber(t[i]))
                {
                    uint v = (uint)(t[i] - '0');
                    for (int j = i + 1, s = i; j < t.Length; j++)
                    {
                        // s is the run's first index. Stopping once j - s exceeds 8 caps a key at
                        // nine digits, at most 999,999,999, which fits in uint.
                        if (j - s > 8 || !char.IsNumber(t[j])) break;
                        v = v * 10 + (uint)(t[j] - '0');
                        i++;
                    }
                    ls.Add(v);
                    continue;
                }
                ls.Add((uint)t[i]);
            }
            return ls;
        }

        /// <summary>
        /// 按顺序对比两个文本
        /// </summary>
        /// <param name="t1"></param>
        /// <param name="t2"></param>
        /// <returns></returns>
        public static int SortText(string t1,string t2)
        {
            List<uint> b1 = NewBuilder(t1);
            List<uint> b2 = NewBuilder(t2);
            int l = Math.Min(b1.Count, b2.Count);
            for (int i = 0; i < l; i++)
            {
                if (b1[i] != b2[i])
                    return b1[i].CompareTo(b2[i]);
            }
            return b1.Count.CompareTo(b2.Count);
        }

        /// <summary>
        /// 转换成有单位的文本
        /// </summary>
        /// <param name="v"></param>
        /// <param name="un"></param>
        /// <returns></returns>
        public static string ToUnitString(string v, int un)
        {
            if (un == 0 || v == "" || v == "0") return v;
            // m is the output length before trimming. un + 2 covers "0." plus un fraction digits
            // when v is short, while v.Length + 1 adds only the point otherwise.
            int m = un + 2;
            if(m<=v.Length)
                m = v.Length + 1;
            char[] bf = new char[m];
            int i = 0;
            int k = v.Length - un;
            for (i = 0; i<k; i++)
            {
                bf[i] = v[i];
            }
            if(i==0)
            {
                bf[0] = '0';
                i = 1;
            }
            // un is reused to mark the output end. It starts just before the point, so an all-zero
            // fraction trims the point too, and it moves past each non-zero fraction digit
            // written.
            un = i;
            bf[i++] = '.';
            // Pads zeros after the point when v has fewer digits than un, as in the 00 before the
            // 5 of 0.005.
            for(k = m-v.Length;i< k; i++)
            {
                bf[i] = '0';
            }
            // s is the first digit of v that belongs after the point.
            int s = v.Length - (m - i);
            for (; s < v.Length; s++)
            {
                bf[i++] = v[s];
                if (v[s] != '0') un = i;
            }
            return new string(bf, 0, un);
        }

        /// <summary>
        /// 代替文字
        /// </summary>
        /// <param name="txt"></param>
        /// <param name="i"></param>
        /// <param name="v"></param>
        public static string Replace(string txt,int i,char v)
        {
            if (txt == null || txt.Length == 0 || i >= txt.Length || i < 0) return txt;
            StringBuilder bf = new StringBuilder(txt);
            bf[i] = v;
            return bf.ToString();
        }

        /// <summary>
        /// 得到文件的名称
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public static string GetFileName(string name)
        {
            if (string.IsNullOrWhiteSpace(name)) return "";
            int i = name.Length - 1;
            for (; i >= 0; i--)
            {
                if (name[i] == '.') break;
            }
            if (i > 0)
                return name.Substring(0, i);
            return "";
        }

        /// <summary>
        /// 返回正常的字符串
        /// </summary>
        /// <param name="C"></param>
        /// <returns></returns>
        public static string Escape(string C)
        {
            // SecurityElement.Escape replaces the XML special characters, such as < with &lt;;
            // null gives "".
            if (C == null) return "";
            else return System.Security.SecurityElement.Escape(C);
        }
    }

    /// <summary>
    /// Recursive-descent evaluator: ReadAddAndSub calls ReadMulAndDiv, which calls ReadValue, so *
    /// and / bind tighter than + and -. When Ignore is false, variable names are lowercased on both
    /// add and lookup, making them case-insensitive; when it is true, names must match exactly.
    /// A diameter (ZJ) given as a variable's value counts as its number.
    /// </summary>
    public class Exp
    {
        private bool Ignore;

        /// <summary>
        /// Variables come as alternating name and value: Eval("a*2", ref err, false, "A", 3) gives
        /// 6, the name matching without regard to case. Pairs with a non-string or blank name are
        /// skipped, an odd trailing item is ignored, and a repeated name keeps its first value. A
        /// blank formula gives 0; a parse or lookup error leaves its message in err and returns 0.
        /// </summary>
        public static double Eval(string txt,ref string err,bool ignore, params object[] variable)
        {
            if (string.IsNullOrWhiteSpace(txt)) return 0;
            Exp ex = new Exp();
            ex.Ignore = ignore;
            if (variable != null)
            {
                for (int i = 1; i < variable.Length; i+=2)
                {
                    if (variable[i-1] is string)
                    {
                        string n = variable[i-1] as string;
                        if (!string.IsNullOrWhiteSpace(n))
                        {
                            double v = variable[i] is ZJ ? (float)(ZJ)variable[i] : Convert.ToDouble(variable[i]);
                            ex.AddVariable(n, v);
                        }
                    }
                }
            }
            double a = 0;
            try
            {
                a = ex.Eval(txt);
            }
            catch(Exception ee)
            {
                err = ee.Message;
            }
            return a;
        }

        /// <summary>
        /// Same as the overload above, but any evaluation error is discarded and 0 returned, which
        /// looks the same as a formula whose value is 0.
        /// </summary>
        public static double Eval(string txt, bool ignore, params object[] variable)
        {
            if (string.IsNullOrWhiteSpace(txt)) return 0;
            Exp ex = new Exp();
            ex.Ignore = ignore;
            if (variable != null)
            {
                for (int i = 1; i < variable.Length; i += 2)
                {
                    if (variable[i - 1] is string)
                    {
                        string n = variable[i - 1] as string;
                        if (!string.IsNullOrWhiteSpace(n))
                        {
                            double v = variable[i] is ZJ ? (float)(ZJ)variable[i] : Convert.ToDouble(variable[i]);
                            ex.AddVariable(n, v);
                        }
                    }
                }
            }
            double a = 0;
            try
            {
                a = ex.Eval(txt);
            }
            catch
            {
            }
            return a;
        }

        public Exp()
        {
        }

        /// <summary>
        /// 计算公式
        /// </summary>
        /// <param name="formula"></param>
        /// <returns></returns>
        public double Eval(string formula)
        {
            TokenReader token = new TokenReader(formula);
            double result = ReadAddAndSub(token);
            Token code = token.ReadNextToken();
            if (code.Code != CodeType.END)
            {
                throw new Exception("错误字符");
            }
            return result;
        }

        private Dictionary<string, double> VariableSet = new Dictionary<string, double>();

        /// <summary>
        /// A name already present keeps its first value, and the new one is dropped without error.
        /// </summary>
        public void AddVariable(string name,double value)
        {
            if (!Ignore) name = name.ToLower();
            if (VariableSet.ContainsKey(name)) return;
            VariableSet.Add(name, value);
        }

        /// <summary>
        /// 读取单个数值或者变量的值（包含正负号）
        /// </summary>
        /// <param name="token"></param>
        /// <returns></returns>
        private double ReadValue(TokenReader token)
        {
            Token code = token.ReadNextToken();
            switch (code.Code)
            {
                // Unary signs recurse, so "--2" gives 2 and "-(1+2)" gives -3.
                case CodeType.OperSub: //负号
                    {
                        token.Adopt();
                        return -ReadValue(token);
                    }
                case CodeType.OperAdd: //正号
                    {
                        token.Adopt();
                        return ReadValue(token);
                    }
                case CodeType.SymBO:   //左括号
                    {
                        token.Adopt();

                        double v = ReadAddAndSub(token);

                        code = token.ReadNextToken();
                        if (code.Code != CodeType.SymBC)  //右括号
                        {
                            throw new Exception("没有右括号");
                        }
                        token.Adopt();
                        return v;
                    }
                case CodeType.Number: //数字
                    {
                        token.Adopt();
                        // Parsed with the invariant culture, so the decimal separator is a point
                        // on every machine.
                        return double.Parse(code.Value, System.Globalization.CultureInfo.InvariantCulture);
                    }
                case CodeType.Letter: //字母开头的变量或者函数
                    {
                        // The word is not consumed here, because ReadVariableOrFun reads it again.
                        return ReadVariableOrFun(token);
                    }
                default:
                    {
                        throw new Exception("错误的");
                    }
            }
        }

        /// <summary>
        /// 读取并计算乘除法
        /// </summary>
        /// <param name="token"></param>
        /// <returns></returns>
        private double ReadMulAndDiv(TokenReader token)
        {
            double leftValue = ReadValue(token);
            while (true)
            {
                Token code = token.ReadNextToken();
                switch (code.Code)
                {
                    case CodeType.OperMul:  //读取到乘法
                        {
                            token.Adopt();
                            leftValue *= ReadValue(token);
                            break;
                        }
                    case CodeType.OperDiv: //读取到除法
                        {
                            token.Adopt();
                            leftValue /= ReadValue(token);
                            break;
                        }
                    default:
                        {
                            //没有找到乘法或除法返回数据
                            return leftValue;
                        }
                }
            }
        }

        /// <summary>
        /// 读取并计算加减法
        /// </summary>
        /// <param name="token"></param>
        /// <returns></returns>
        private double ReadAddAndSub(TokenReader token)
        {
            double leftValue = ReadMulAndDiv(token);
            while (true)
            {
                Token code = token.ReadNextToken();
                switch (code.Code)
                {
                    case CodeType.OperAdd: //读取到加法
                        {
                            token.Adopt();
                            leftValue += ReadMulAndDiv(token);
                            break;
                        }
                    case CodeType.OperSub: //读取到减法
                        {
                            token.Adopt();
                            leftValue -= ReadMulAndDiv(token);
                            break;
                        }
                    default:
                        {
                            //没有找到加法或减法返回数据
                            return leftValue;
                        }
                }
            }
        }


        /// <summary>
        /// 计算函数或者变量的值
        /// </summary>
        /// <param name="token"></param>
        /// <returns></returns>
        private double ReadVariableOrFun(TokenReader token)
        {
            Token word = token.ReadNextToken();
            token.Adopt();
            Token code = token.ReadNextToken();

            if (code.Code != CodeType.SymBO)
            {
                double value;
                string name = !Ignore ? word.Value.ToLower() : word.Value;

                if (!VariableSet.TryGetValue(name, out value))
                {
                    throw new Exception("错误字符");
                }
                return value;
            }
            token.Adopt();
            List<object> Params = new List<object>();
            code = token.ReadNextToken();
            // An empty argument list goes straight to the closing parenthesis.
            if (code.Code != CodeType.SymBC)
            {
                while (true)
                {
                    Params.Add(ReadAddAndSub(token));
                    code = token.ReadNextToken();
                    //右括号？
                    if (code.Code == CodeType.SymBC)
                    {
                        break;
                    }
                    if (code.Code != CodeType.SymSEP)//分割符？
                    {
                        throw new Exception("错误字符");
                    }
                    else
                    {
                        token.Adopt();
                    }
                }
            }
            // Consumes the closing parenthesis that ended the argument loop.
            token.Adopt();
            return CallFun(word.Value, Params);
        }

        /// <summary>
        /// 调用函数
        /// </summary>
        /// <param name="name"></param>
        /// <param name="values"></param>
        /// <returns></returns>
        private double CallFun(string name, List<object> values)
        {
            Type[] Params = new Type[values.Count];
            for (int i = 0; i < values.Count; i++)
            {
                Params[i] = typeof(double);
            }
            //首先在.net类库的Math静态类中找指定参数名称的方法
            System.Reflection.MethodInfo method = typeof(System.Math).GetMethod(name,
                System.Reflection.BindingFlags.Public |
                System.Reflection.BindingFlags.Static |
                System.Reflection.BindingFlags.Instance |
                System.Reflection.BindingFlags.IgnoreCase, null, Params, null);
            if (method == null)
            {
                //然后在本类中找
                method = typeof(Exp).GetMethod(name,
                     System.Reflection.BindingFlags.NonPublic |
                    System.Reflection.BindingFlags.Static
                    | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.IgnoreCase, null, Params, null);

                if (method == null)
                {
                    throw new Exception("未知的函数");
                }
            }
            object value = method.Invoke(null, values.ToArray());

            if (value == null)
            {
                throw new Exception("未知的函数");
            }
            else
            {
                return (double)value;
            }
        }

        /// <summary>
        /// Three-argument forms reached through CallFun, since Math has only two-argument Max and
        /// Min.
        /// </summary>
        private static double Max(double val1,double val2,double val3)
        {
            val1 = val1 > val2 ? val1 : val2;
            return val1 > val3 ? val1 : val3;
        }

        private static double Min(double val1, double val2, double val3)
        {
            val1 = val1 < val2 ? val1 : val2;
            return val1 < val3 ? val1 : val3;
        }
    }
}
