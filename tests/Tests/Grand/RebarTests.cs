/*
 * Checks the rebar value types by parsing strings through implicit conversions, printing them
 * back, applying arithmetic and storing them. RoundTrip writes a value to an FStream, rewinds and
 * reads it back as a new T. Further tests split a beam label into its parts and drive BookOutputF
 * through Start/End pairs to produce schedule rows.
 */
using System;
using System.Collections.Generic;
using Grand;
using Xunit;

namespace Tests.Grand
{
    public class RebarTests
    {
        static T RoundTrip<T>(T v) where T : IFileObject, new()
        {
            var f = new FStream();
            f.WriteObject(v);
            // Without rewinding, the read would start at the end of what was just written.
            f.Position = 0;
            return f.ReadObject<T>();
        }

        [Fact]
        public void RebarValuesParsePrintAndStore()
        {
            // Lower-case input prints in upper case.
            JB jb = "c";
            Assert.Equal("C", jb.ToString());
            Assert.Equal("\x84", jb.RepString);
            Assert.Equal("\x82\x83", JB.Replace("Ab", false));
            Assert.Equal("AB", JB.Replace("\x82\x83", true));
            ZJ zj = 7.5f;
            Assert.Equal("7.5", zj.ToString());
            Assert.Equal(-0.5f, ZJ.Koujian(45));

            JB_ZJ jz = "B25";
            Assert.Equal("B25", jz.ToString());
            Assert.True(RoundTrip(jz) == jz);

            string t = "2 A7.5/10";
            // Extract consumes the matched text from t, leaving "2 \n".
            var two = JB_2ZJ.Extract(ref t, true).Value;
            Assert.True(two.IsTwoType);
            Assert.Equal("A7.5/10", two.ToString());
            Assert.Equal("2 \n", t);
            Assert.True(RoundTrip(two) == two);

            var jj = new JB_2ZJ_2JJ("A7.5/3@60/45");
            Assert.Equal("A7.5/3@60/45", jj.ToString());
            // Serialising to bytes and rebuilding must print the same text.
            Assert.Equal(jj.ToString(), new JB_2ZJ_2JJ(jj.GetBytes()).ToString());
            // Text that does not parse prints as an empty string.
            Assert.Equal("", new JB_2ZJ_2JJ("none").ToString());

            SL_JB_ZJ sl = "3B20";
            Assert.Equal(3, sl.SL);
            Assert.Equal("3B20", sl.ToString());
            // Subtraction lowers the count: 3 − 2 = 1.
            Assert.Equal(1, (sl - 2).SL);
            Assert.True(RoundTrip(sl) == sl);

            SL_JB_2ZJ sl2 = "4C25/20";
            Assert.Equal(4, sl2.SL);
            Assert.True(sl2.IsTwoType);
            Assert.True(RoundTrip(sl2) == sl2);

            string lt = "1.5~2";
            // "1.5~2" yields a minimum of 15 and a maximum of 20, ten times the typed values.
            var len = SLength.Extract(ref lt, 1).Value;
            Assert.Equal(15, len.Min);
            Assert.Equal(20, len.Max);
            Assert.Equal("15~20", len.ToString());
            Assert.True(new SLength(10, 0) + new SLength(3, 5) == new SLength(13, 15));
            Assert.True(RoundTrip(len) == len);
        }

        [Fact]
        public void BeamLabelParses()
        {
            var b = new BeamFocus("KL1(2) 300x600 Y500x250 A8@100/200(2) 2B25;4B25 Y4C12");
            Assert.Equal("KL1", b.Name);
            Assert.Equal("2B25", b.TopMain);
            Assert.Equal("4B25", b.ButMain);
            Assert.Equal("Y4C12", b.YeJin);
            Assert.Equal(250, b.YeSize.Height);
            Assert.Equal(300, b.Size.Width);
            Assert.Equal(BeamType.KL, b.BType);
            var f = new FStream();
            // Writes, rewinds and reads into a new instance, then compares one parsed part.
            b.Write(f);
            f.Position = 0;
            var c = new BeamFocus();
            c.Read(f);
            Assert.Equal(b.TopMain, c.TopMain);
        }

        [Fact]
        public void ScheduleRowsComeOutAsText()
        {
            // Records two bars, each between Start and End.
            var bk = new BookOutputF();
            bk.Name = "KL1";
            bk.Start();
            bk.JBZJ = "B25";
            bk.SL = 4;
            bk.JSL = 3;
            bk.SetLwg(3, "150");
            bk.SetRwg(12, "100");
            bk.AddLength((SLength)3000);
            bk.BeiZhu = " 上部 ";
            bk.End();
            bk.Start();
            bk.JBZJ = "A8";
            bk.SL = 2;
            bk.AddJentou("T", 30);
            bk.AddLength((SLength)1000);
            bk.End();
            var rows = bk.ToList();
            // Only one row comes out for the two bars recorded.
            Assert.Single(rows);
            // The padded remark comes out trimmed.
            Assert.Equal(new[] { "KL1", "10312", "150;3000;100", "B25", "4*3", "上部", "" }, (string[])rows[0]);
        }
    }
}
