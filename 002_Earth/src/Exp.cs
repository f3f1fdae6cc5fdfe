/*
 * Evaluates an arithmetic, comparison and conditional expression string to a double in one
 * left-to-right pass, with no separate tokenizer. The private Eval walks a shared cursor k,
 * pushing operands into a values list and operators into an opers list. GetVal reads numbers,
 * GetName reads variables, object members and function calls, and a '(' or a '?:' branch recurses
 * into Eval on the same text and cursor. Eval_1 and Eval_2 fold the lists through Reckon; a
 * failure sets the ref err string and yields 0.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.Reflection;

namespace Earth
{
	/// <summary>
	///     算式分析
	/// </summary>
	/// <remarks>
	///		算式中支持的运算符: + 加，- 减，* 乘，/ 除，^ 乘方，&lt; 小于，> 大于，= 等于，
	///		&gt;= 大于等于，&lt;= 小于等于，? :之间一元运算符判断
	///		多元一般的运算表达式: 'x ^ 2 + y ^ 2 + 3 * x + 3 * y + 165' <p>
	///		一般的条件计算: x >= 0 ? 1 : 0 <p>
	///		多元条件计算: x = y ? x + 3 : y  2 > 1 ? 1 : 0 <p> 
	///		支持系统默认的算式:
	///		x,y,z 为自定义变量 <p>
	///		Abs(x) => Math.Abs(x) 绝对值 <p>
	///		Ceiling(x) => Math.Ceiling(x) 向上舍入 <p>
	///		Cos(x) => Math.Cos(x) 余弦函数 <p>
	///		Floor(x) => Math.Floor(x) 向下舍入 <p>
	///		Log(x, base) => Math.Log(x, base) 指定基数的对数 <p>
	///		Log(x) => Math.Log(x) <p>
	///		Max() => Math.Max() <p>
	///		Min => Math.Min() <p>
	///		Pow(x, y) => Math.Pow(x, y) X的Y次方 <p>
	///		Sin() => Math.Sin() <p>
	///		Sqrt => Math.Sqrt() 平方根 <p>
	///		Tan() => Math.Tan <p>
	/// </remarks>
	public static class Exp
	{
		/// <summary>
		/// For two sign characters this returns the sign of their product, e.g. '-' and '-' give
		/// '+', '+' and '-' give '-'.
		/// </summary>
		static char Exchange(char a, char b)
		{
			if (b == '+')
				return a;
			if (a == '+')
				return '-';
			return '+';
		}

		/// <summary>
		/// Comparison and logic operators yield 1 for true and 0 for false, so their results can
		/// feed further arithmetic or a '?' test.
		/// </summary>
		static double Reckon(double a, double b, char fu)
		{
			switch (fu)
			{
				case '+': return a + b;
				case '-': return a - b;
				case '*': return a * b;
				case '/': return a / b;
				case '^': return Math.Pow(a, b);
				case '>': return a > b ? 1 : 0;
				case '<': return a < b ? 1 : 0;
				case '=': return a == b ? 1 : 0;
				case '&': return a > 0 && b > 0 ? 1 : 0; //左右两边的表达式必须同时满足
				case '|': return a > 0 || b > 0 ? 1 : 0; //左右两边的表达式有一个满足即可
				// 'A' and 'B' are the codes Eval substitutes for ">=" and "<=" so every operator
				// fits in one char.
				case 'A': return a >= b ? 1 : 0;
				case 'B': return a <= b ? 1 : 0;
			}
			// An operator character with no case here yields 0 rather than an error.
			return 0;
		}

		/// <summary>
		/// Reads an unsigned decimal literal from k and leaves k on the first character that is
		/// neither a digit nor a dot; the sign is handled by Eval as a separate operator.
		/// </summary>
		static double GetVal(ref string txt, ref int k)
		{
			double p = 0;
			double q = 0;
			int n = 0;
			bool pz = true;
			while (k < txt.Length)
			{
				char c = txt[k++];
				if (c > '/' && c < ':')
				{
					// 48 is the code of '0', so this yields the digit's value.
					int i = c - 48;
					if (pz)
						p = p * 10 + i;
					else
					{
						q = q * 10 + i;
						++n;
					}
				}
				else if (c == '.')
				{
					// A second '.' ends the number; that dot has already been consumed by k++.
					if (!pz)
						break;
					pz = false;
				}
				else
				{
					k--;
					break;
				}
			}
			// The fraction is kept as an integer q with its digit count n, so "12.05" gives p =
			// 12, q = 5, n = 2 and 12 + 5 * 0.01 = 12.05; the leading zero survives through n.
			if (pz || q == 0)
				return p;
			return p + (q * Math.Pow(10, -n));
		}

		//判断是否为数字类型 
		static bool IsNumericType(object v)
		{
			Type T = v.GetType();
			TypeCode code = Type.GetTypeCode(T);
			return (T.IsPrimitive && T.IsValueType && !T.IsEnum && code != TypeCode.Char && code != TypeCode.Boolean) || code == TypeCode.Decimal;
		}

		//寻找表达式单元中的全局常量或全局变量或自定义对象的成员
		static object Find(string name, object[] variable, bool Ignore)
		{
			if (variable != null && variable.Length > 0)
			{
				// variable holds name/value pairs: even slots are names and odd slots their
				// values. The first match wins, and a trailing unpaired name is never read.
				for (int i = 1; i < variable.Length; i += 2)
				{
					string nm = (string)variable[i - 1];
					// The ToLower comparison is tried regardless of Ignore, so a name that differs
					// only in case still matches.
					if (Ignore && name == nm || name.ToLower() == nm.ToLower())
						return variable[i];
				}
			}
			return null;
		}

		static object Find(string name, object typ)
		{
			// Looks for a readable public property first, instance or static and ignoring case,
			// and falls back to a public field of the same name.
			PropertyInfo info = typ.GetType().GetProperty(name, BindingFlags.Public | BindingFlags.IgnoreCase | BindingFlags.Instance | BindingFlags.Static | BindingFlags.GetProperty);
			if (info != null && info.CanRead)
				return info.GetValue(typ, null);
			FieldInfo field = typ.GetType().GetField(name, BindingFlags.Public | BindingFlags.IgnoreCase | BindingFlags.Instance | BindingFlags.Static | BindingFlags.GetProperty);
			if (field != null)
				return field.GetValue(typ);
			return null;
		}

		//表达式单元
		static double GetName(ref string txt, ref int k, ref string err, object[] variable, object typ, bool Ignore)
		{
			StringBuilder str = new StringBuilder(5);
			// Set once a space follows the identifier, so a later letter or digit ends the name
			// instead of being joined to it.
			bool space = false;
			string name = "";
			while (k < txt.Length)
			{
				char ch = txt[k++];
				if (ch >= 'a' && ch <= 'z' ||
					ch >= 'A' && ch <= 'Z' ||
					ch >= '0' && ch <= '9')
				{
					if (space)
					{
						k--;
						break;
					}
					str.Append(ch);
				}
				else if (ch == '.')
				{
					// A '.' makes the text before it an object: it must be found among the
					// variables and must not be a number. The rest of the path is then read as a
					// member of that object by the recursive call.
					if (typ == null)
					{
						name = str.ToString();
						var val = Find(name, variable, Ignore);
						if (val == null || IsNumericType(val))
						{
							err = "在表达式查找 '" + name + "' 时出错!";
							return 0;
						}
						typ = val;
					}
					return GetName(ref txt, ref k, ref err, variable, typ, Ignore);
				}
				else if (ch == ' ')
					space = true;
				else
				{
					k--;
					break;
				}
			}
			name = str.ToString();

			// Spaces between the name and '(' are skipped; any other character is left for Eval.
			while (k < txt.Length)
			{
				char ch = txt[k++];
				if (ch != ' ')
				{
					if (ch == '(')
					{
						var arrary = Parameter(ref txt, ref k, ref err, variable, Ignore);
						if (arrary == null || err != "")
						{
							// "delegate" in err is treated as a signal, not a failure, and is
							// cleared so the call goes ahead.
							if (err == "delegate")
								err = "";
							else
							{
								if (err == "")
									err = "函数调用异常!";
								return 0;
							}
						}
						Type[] tV = null;
						if (arrary != null)
						{
							tV = new Type[arrary.Length];
							for (int i = 0; i < arrary.Length; i++)
							{
								// Parameter returns only doubles, so the method is looked up with
								// an all-double signature; overloads taking other types are not
								// matched.
								tV[i] = typeof(double);
							}
						}
						else
							tV = new Type[0];
						// Without an object, the name is looked up as a static method of Math,
						// case-insensitively, so "sqrt(4)" finds Math.Sqrt.
						Type t = typ != null ? typ.GetType() : typeof(Math);
						MethodInfo method = t.GetMethod(name, BindingFlags.Static | BindingFlags.Instance | BindingFlags.Public | BindingFlags.IgnoreCase, null, tV, null);
						if (method == null)
							err = "表达式预解析时函数: " + name + "，在'Math'类中未找到!";
						else
							return Convert.ToDouble(method.Invoke(typ != null ? typ : null, arrary));
						return 0;
					}
					k--;
					break;
				}
			}
			// No '(' followed, so the name is a value: a member of the object from a dotted path,
			// or else an entry in the variable pairs.
			if (typ != null)
			{
				var v = Find(name, typ);
				if (v == null || !IsNumericType(v))
				{
					err = "表达式中系统变量 '" + name + "' 没找到!";
					return 0;
				}
				return Convert.ToDouble(v);
			}
			else
			{
				var val = Find(name, variable, Ignore);
				if (val == null || !IsNumericType(val))
				{
					err = "表达式中变量 '" + name + "' 没找到或不是数值!";
					return 0;
				}
				return Convert.ToDouble(val);
			}
		}

		/// <summary>
		/// Splits the arguments at commas outside nested groups and evaluates each one as its own
		/// expression with the same variables. The depth count stops a ',' or a ')' inside a nested
		/// group from ending an argument or the list. An empty argument, "()" included, sets err.
		/// </summary>
		static object[] Parameter(ref string txt, ref int k, ref string err, object[] variable, bool Ignore)
		{
			List<object> list = new List<object>(5);
			int braces = 0;
			StringBuilder str = new StringBuilder(5);
			while (k < txt.Length)
			{
				char ch = txt[k++];
				if (ch == ',' && braces == 0)
				{
					if (str.Length == 0)
					{
						err = "对象调用参数服务器被调用时出错!";
						return null;
					}
					list.Add(Eval(str.ToString(), ref err, Ignore, variable));
					str.Clear();
					braces = 0;
				}
				else if (ch == '(')
				{
					str.Append(ch);
					++braces;
				}
				else if (ch == ' ')
				{
					// Leading spaces of an argument are dropped so that a lone space does not
					// count as a non-empty argument.
					if (str.Length > 0)
						str.Append(ch);
				}
				else if (ch == ')')
				{
					// Only a ')' at depth zero closes the argument list and the call; the final
					// argument is evaluated here.
					if (braces == 0)
					{
						if (str.Length == 0)
						{
							err = "对象调用参数服务器被调用时出错!";
							return null;
						}
						list.Add(Eval(str.ToString(), ref err, Ignore, variable));
						str.Clear();
						braces = 0;
						break;
					}
					else
					{
						str.Append(ch);
						--braces;
					}
				}
				else
					str.Append(ch);
			}
			if (list.Count == 0)
				return null;
			return list.ToArray();
		}

		/// <summary>
		///   计算表达式的值
		/// </summary>
		public static double Eval(string txt, ref string err, bool Ignore, params object[] variable)
		{
			// Empty or blank text yields 0 without setting err.
			if (string.IsNullOrWhiteSpace(txt))
				return 0;
			int k = 0;
			return Eval(ref txt, ref k, false, ref err, variable, Ignore, -1);
		}

		static double Eval(ref string txt, ref int k, bool braces, ref string err, object[] variable, bool Ignore, int taojan = -1)
		{
			// The list starts as "0 +" so the first operand, or a leading unary minus, has a left
			// side. After an operand, opers holds one fewer entry than values, and opers[i] joins
			// values[i] and values[i + 1].
			List<double> values = new List<double>(6) { 0 };
			List<char> opers = new List<char>(6) { '+' };
			// braces1 is true when the last token was an operand, so the next token must be an
			// operator.
			bool braces1 = false;
			// op is -1 normally. When this call is the true branch of "?:", op holds 1 or 0 for
			// whether the condition held.
			int op = taojan;
			while (k < txt.Length)
			{
				char ch = txt[k];
				if (ch == '-' || ch == '+' || ch == '*' || ch == '/' || ch == '^')
				{
					if (braces1)
					{
						// '^' binds tighter than a pending * or /, and nests to the right.
						if (ch != '^')
							Eval_1(values, opers);
						// Subtraction is stored as "+ (-1) *" so that Eval_2's right-to-left fold
						// stays correct, e.g. "6-2*3" becomes 0 + 6 + (-1*2)*3 = 0.
						if (ch == '-')
						{
							opers.Add('+');
							opers.Add('*');
							values.Add(-1);
						}
						else
							opers.Add(ch);
						braces1 = false;
					}
					else if (ch == '-')
					{
						// A '-' with no left operand is unary: "-2^2" becomes -1 * (2^2) = -4,
						// since ^ is folded first.
						opers.Add('*');
						values.Add(-1);
					}
					else
					{
						err = "表达式中第" + k + "错误符号的操作符	，当前表达式中遇到非法字符!";
						return 0;
					}
					++k;
				}
				else if (ch > '/' && ch < ':')
				{
					if (braces1)
					{
						err = "表达式中第" + k + "错误符号的数字，当前表达式中遇到非法字符!";
						return 0;
					}
					double val = GetVal(ref txt, ref k);
					values.Add(val);
					braces1 = true;
				}
				else if (ch == '(')
				{
					if (braces1)
					{
						err = "表达式中第" + k + "错误符号的括号	，当前表达式中遇到非法字符!";
						return 0;
					}
					++k;
					// A '(' evaluates the group in a nested call that consumes text up to and
					// including its ')'.
					double val = Eval(ref txt, ref k, true, ref err, variable, Ignore, -1);
					if (err != "")
						return 0;
					values.Add(val);
					braces1 = true;
				}
				else if (ch == ')')
				{
					if (!braces)
					{
						err = "意外之外的右括号，当前表达式中遇到非法字符!";
						return 0;
					}
					braces = false;
					++k;
					break;
				}
				else if (ch >= 'a' && ch <= 'z' || ch >= 'A' && ch <= 'Z')
				{
					if (braces1)
					{
						err = "表达式中第" + k + "错误，当前表达式中遇到非法字符!";
						return 0;
					}
					double v = GetName(ref txt, ref k, ref err, variable, null, Ignore);
					if (err != "")
						return 0;
					values.Add(v);
					braces1 = true;
				}
				else if (ch == '?')
				{
					if (!braces1)
					{
						err = "表达式中第" + k + "错误操作符，当前表达式中遇到非法字符!";
						return 0;
					}
					++k;
					// The condition is collapsed to one value; any value above 0 counts as true.
					Eval_2(values, opers);
					int j = values[values.Count - 1] > 0 ? 1 : 0;
					// The rest of the text, both branches included, is parsed by the nested call,
					// whose value becomes this call's result.
					double val = Eval(ref txt, ref k, braces, ref err, variable, Ignore, j);
					if (err != "")
						return 0;
					return val;
				}
				else if (ch == ':')
				{
					// A ':' is only valid inside a true branch, where op was set by the '?'.
					if (!braces1 || op == -1)
					{
						err = "表达式中第" + k + "错误操作符，当前表达式中遇到非法字符!";
						return 0;
					}
					++k;
					// Both branches are evaluated, so an error in the branch not taken still
					// fails. For "x >= 0 ? 1 : 0" with x = -2, op is 0 and the false branch's 0 is
					// returned.
					Eval_2(values, opers);
					double val = Eval(ref txt, ref k, braces, ref err, variable, Ignore, -1);
					if (err != "")
						return 0;
					if (op == 1)
						return values[values.Count - 1];
					return val;
				}
				else if (ch == '>' || ch == '<' || ch == '=' || ch == '&' || ch == '|')
				{
					// An operator as the last character is rejected, which also keeps the txt[k]
					// look-ahead below inside the string.
					if (!braces1 || k + 1 == txt.Length)
					{
						err = "表达式中第" + k + "错误的非法的操作符，非法字符!";
						return 0;
					}
					++k;
					if (ch == '>' && txt[k] == '=')
					{
						ch = 'A';
						++k;
					}
					if (ch == '<' && txt[k] == '=')
					{
						ch = 'B';
						++k;
					}
					// Everything to the left is collapsed first, so comparisons, & and | share the
					// lowest precedence and combine left to right: "1+2>2" is 3 > 2 = 1.
					Eval_2(values, opers);
					opers.Add(ch);
					braces1 = false;
				}
				else if (ch == ' ')
					++k;
				else
				{
					err = "表达式中第" + k + "错误符号的操作符	，当前表达式中遇到非法字符!";
					break;
				}
			}
			if (err != "")
				return 0;
			// The text ended inside a group whose ')' never came.
			if (braces)
			{
				err = "意外另一侧的左括号，当前表达式中遇到非法字符!"; return 0;
			}
			// The text ended on an operator, or the group was empty, as in "()".
			if (!braces1)
			{
				err = "意外的运算符，当前表达式中遇到非法字符!"; return 0;
			}
			Eval_2(values, opers);
			// A '?' whose ':' never came leaves op set.
			if (op != -1)
			{
				err = "? :错误表达式, 当前表达式中遇到非法字符!"; return 0;
			}
			return values[values.Count - 1];
		}

		static void Eval_1(List<double> values, List<char> opers)
		{
			// Folds the pending ^, * and / as soon as the next + - * / arrives, so these bind
			// tighter than + and -: in "8/2/2", 8/2 becomes 4 before the last /.
			while (opers[opers.Count - 1] == '*' || opers[opers.Count - 1] == '/' || opers[opers.Count - 1] == '^')
			{
				// values[Count - 2] and values[Count - 1] are the two operands of the last
				// operator, which is folded and then removed along with the right operand.
				values[values.Count - 2] = Reckon(values[values.Count - 2], values[values.Count - 1], opers[opers.Count - 1]);
				values.RemoveAt(values.Count - 1);
				opers.RemoveAt(opers.Count - 1);
			}
		}

		static void Eval_2(List<double> values, List<char> opers)
		{
			if (values.Count < 2)
				return;
			// Folds from the right, so "2^3^2" gives 2^9 = 512; subtraction stored as "+ (-1) *"
			// keeps this right-to-left order correct.
			for (int i = values.Count - 2; i >= 0; i--)
				values[i] = Reckon(values[i], values[i + 1], opers[i]);
			// Leaves a single value and no operators, matching the state after one operand.
			double val = values[0];
			values.Clear();
			opers.Clear();
			values.Add(val);
		}
	}
}
