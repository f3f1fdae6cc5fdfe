/*
 * Pins worked cases for the Overt array and list helpers, the Text parsing, sorting and formatting
 * helpers, the Exp expression evaluator with named variables and its error messages, and
 * Grand.SortedList's ordering of items its comparer calls equal.
 */
using System;
using System.Collections.Generic;
using Grand;
using Xunit;

namespace Tests.Grand
{
    public class TextTests
    {
        [Fact]
        public void OvertHelpers()
        {
            // "a1" and "a2" match on their first letter. The result keeps "a2" in its later place
            // after "b", so the later of two equal items survives.
            Assert.Equal(new[] { "b", "a2" }, Overt.Distinct(new[] { "a1", "b", "a2" }, (x, y) => x[0] == y[0]));
            var arr = new[] { 1, 3 };
            // {1, 3} becomes {1, 2, 3} after inserting 2 at index 1, then {2, 3} after removing
            // index 0.
            Overt.ArrayInsertAdd(ref arr, 1, 2);
            Overt.ArrayRemoveAt(ref arr, 0);
            Assert.Equal(new[] { 2, 3 }, arr);
            // 1 and 2 lie within 1 of each other and merge to 2, which then merges with 3 to give
            // 3. 10 matches nothing, and the merged value ends up after it.
            var merged = Overt.Merge(new[] { 1, 2, 10, 3 }, (x, y) => Math.Abs(x - y) <= 1, (x, y) => Math.Max(x, y));
            Assert.Equal(new[] { 10, 3 }, merged);
            // Rounds to a multiple of 5: 13 is 2 from 15 and 3 from 10, and -13 mirrors it to -15.
            Assert.Equal(15, Overt.Round(13, 5));
            Assert.Equal(-15, Overt.Round(-13, 5));
            var ls = new List<int> { 3, 1, 2 };
            // A predicate true for x > y yields ascending order, so true marks a pair that is out
            // of order.
            Overt.Sort(ls, (x, y) => x > y);
            Assert.Equal(new[] { 1, 2, 3 }, ls);
            Assert.Equal(1, Overt.ThreeState(0.5, 0.1));
        }

        [Fact]
        public void TextHelpers()
        {
            // Val reads the leading number and stops at the first non-digit.
            Assert.Equal(12, Text.Val("12abc"));
            string v = "a12b";
            // With true, each match is cut out of v and replaced by a newline: "a12b" becomes
            // "a\nb", and the match "12" is returned.
            var g = Text.GetGroups(ref v, @"\d+", true);
            Assert.Equal("12", g[0].Value);
            Assert.Equal("a\nb", v);
            var names = new List<string> { "file10", "file2", "file1" };
            // SortText compares runs of digits by value, so file2 comes before file10.
            names.Sort(Text.SortText);
            Assert.Equal(new[] { "file1", "file2", "file10" }, names);
            // Moves the decimal point left by the given count: "12345" with 2 gives 123.45, "5"
            // with 3 is padded to 0.005, and "1200" with 2 drops its zeros and point to give "12".
            Assert.Equal("123.45", Text.ToUnitString("12345", 2));
            Assert.Equal("0.005", Text.ToUnitString("5", 3));
            Assert.Equal("12", Text.ToUnitString("1200", 2));
            // Splits only at every second separator.
            Assert.Equal(new[] { "a,b", "c,d" }, Text.Split("a,b,c,d", ',', 2));
        }

        [Fact]
        public void ExpEvaluatesVariablesAndFunctions()
        {
            string err = null;
            Assert.Equal(14, Exp.Eval("2+3*4", ref err, false));
            // Variables come as name/value pairs after the flag, and names may be Chinese: 35 × 25
            // + 50 = 925.
            Assert.Equal(35 * 25 + 50, Exp.Eval("35*直径+起步距", ref err, false, "直径", 25, "起步距", 50));
            Assert.Equal(5, Exp.Eval("max(1, 5, 3)", ref err, false));
            // With the flag false, names match without regard to case, so "x" finds "X".
            Assert.Equal(3, Exp.Eval("sqrt(x)", ref err, false, "X", 9));
            Assert.Null(err);
            // Subtraction groups left to right: (1 - 2) - 3 = -4, not 1 - (2 - 3) = 2.
            Assert.Equal(-4, Exp.Eval("1-2-3", false));
        }

        [Fact]
        public void ExpReportsErrors()
        {
            string err = null;
            // An unknown variable name sets err to the message checked below.
            Exp.Eval("y+1", ref err, false, "x", 1);
            Assert.Equal("错误字符", err);
            err = null;
            Exp.Eval("f()", ref err, false);
            Assert.Equal("未知的函数", err);
            err = null;
            Exp.Eval("(1+2", ref err, false);
            Assert.NotNull(err);
            err = null;
            // With the flag true, names are case-sensitive: "X" matches, but "x" leaves err set.
            Assert.Equal(2, Exp.Eval("X", ref err, true, "X", 2));
            Exp.Eval("x", ref err, true, "X", 2);
            Assert.NotNull(err);
        }

        [Fact]
        public void SortedListKeepsTheComparersOrder()
        {
            // Inside namespace Tests.Grand, a bare Grand would resolve to Tests.Grand, so global::
            // reaches the library namespace.
            var ls = new global::Grand.SortedList<string>(StringComparer.OrdinalIgnoreCase);
            foreach (var s in new[] { "b", "C", "a", "B" })
                ls.Add(s);
            // "b" and "B" compare equal and keep their insertion order. IndexOf gives 2 for "B",
            // not the equal "b" at 1, and Remove("b") takes the lowercase one.
            Assert.Equal(new[] { "a", "b", "B", "C" }, ls);
            Assert.Equal(2, ls.IndexOf("B"));
            Assert.Equal(-1, ls.IndexOf("d"));
            Assert.True(ls.Remove("b"));
            Assert.Equal(new[] { "a", "B", "C" }, ls);
        }
    }
}
