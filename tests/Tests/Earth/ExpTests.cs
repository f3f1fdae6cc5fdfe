/*
 * Tests `Earth.Exp.Eval`, which takes the expression, a ref error string, a flag, and then
 * name/value pairs for variables. It checks member access, functions, the conditional operator and
 * operator precedence, and that errors are reported through the error string rather than thrown.
 */
using System.Drawing;
using Xunit;
using Exp = global::Earth.Exp;

namespace Tests.Earth
{
    public class ExpTests
    {
        [Fact]
        public void EvalReadsNamesAndMembers()
        {
            string err = "";
            // With x = 3 and y = 4: 9 + 16 + 9 = 34.
            Assert.Equal(34, Exp.Eval("x ^ 2 + y ^ 2 + 3 * x", ref err, false, "x", 3, "y", 4));
            // `p.y` finds the point's Y of 3, so 2 + max(3, 1) = 5.
            Assert.Equal(5, Exp.Eval("p.X + max(p.y, 1)", ref err, false, "p", new Point(2, 3)));
            // The name `w` matches the `W` that was passed, so names are matched without regard to
            // case.
            Assert.Equal(1, Exp.Eval("w >= 10 ? 1 : 0", ref err, false, "W", 12));
            Assert.Equal(8, Exp.Eval("x > 0 ? (x + 1) * 2 : 0", ref err, false, "x", 3));
            Assert.Equal(8, Exp.Eval("max(pow(2, 3), 5)", ref err, false));
            // The literal is beyond the range of int and still keeps its fraction.
            Assert.Equal(3000000000.5, Exp.Eval("3000000000.5", ref err, false));
            Assert.Equal(0.12345678901, Exp.Eval("0.12345678901", ref err, false), 12);
            Assert.Equal("", err);
        }

        [Fact]
        public void PowerBindsTighterThanProducts()
        {
            string err = "";
            Assert.Equal(18, Exp.Eval("2*3^2", ref err, false));
            // Division and multiplication go left to right: 8/4 = 2, then 2·2 = 4.
            Assert.Equal(4, Exp.Eval("8/2^2*2", ref err, false));
            // Power groups from the right: 2^(3^2) = 2^9 = 512.
            Assert.Equal(512, Exp.Eval("2^3^2", ref err, false));
            // A minus after an operator is a sign: 8/(-2) = -4, then -4/2 = -2.
            Assert.Equal(-2, Exp.Eval("8/-2/2", ref err, false));
            Assert.Equal("", err);
        }

        [Fact]
        public void EvalReportsBadNames()
        {
            string err = "";
            // A double has no member `MaxValue` reachable here, so the error string is filled.
            Exp.Eval("n.MaxValue", ref err, false, "n", 5.0);
            Assert.NotEqual("", err);
            err = "";
            // `z` was never given a value.
            Exp.Eval("z + 1", ref err, false, "x", 1);
            Assert.NotEqual("", err);
        }
    }
}
