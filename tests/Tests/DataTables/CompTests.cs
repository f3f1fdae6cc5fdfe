using System.Collections.Generic;
using System.Data;
using System.Linq;
using DataTables;
using Xunit;

namespace Tests.DataTables
{
    public class CompTests
    {
        static DataTable Pieces(params int[] lengthCount)
        {
            DataTable dt = new DataTable();
            dt.Columns.Add("长度");
            dt.Columns.Add("数量");
            for (int i = 0; i < lengthCount.Length; i += 2)
                dt.Rows.Add(lengthCount[i] + "", lengthCount[i + 1] + "");
            return dt;
        }

        /// <summary>Pieces cut per length over all rows, and checks each row's pieces fit its bars.</summary>
        static Dictionary<int, int> Cut(DataTable result)
        {
            Dictionary<int, int> cut = new Dictionary<int, int>();
            foreach (DataRow r in result.Rows)
            {
                int bars = int.Parse(r["加工项1"] + ""), used = 0;
                foreach (string part in (r["加工项1根数或等长"] + "").Split('+'))
                {
                    int len = int.Parse(part.Split(':')[0]), n = int.Parse(part.Split(':')[1]);
                    cut[len] = (cut.ContainsKey(len) ? cut[len] : 0) + n;
                    used += len * n;
                }
                Assert.True(used <= bars * int.Parse(r["定尺"] + ""), "row over its bars: " + r["加工项1根数或等长"]);
            }
            return cut;
        }

        [Fact]
        public void OneStockCutsEveryPieceFillersIncluded()
        {
            DataTable result = new Comp().LastFunction(Pieces(1700, 7, 900, 3, 4000, 2, 2000, 5), "6000", "短料相同");
            Dictionary<int, int> cut = Cut(result);
            Assert.Equal(new Dictionary<int, int> { { 1700, 7 }, { 900, 3 }, { 4000, 2 }, { 2000, 5 } }, cut);
            Assert.All(result.Rows.Cast<DataRow>(), r => Assert.Equal("6000", r["定尺"]));
        }

        [Fact]
        public void TwoStocksCutEveryPieceWithTheirOffcuts()
        {
            DataTable result = new Comp().LastFunction(Pieces(1700, 7, 900, 3, 4000, 2, 2000, 5, 7000, 1), "6000/9000", "短料相同");
            Dictionary<int, int> cut = Cut(result);
            Assert.Equal(new Dictionary<int, int> { { 1700, 7 }, { 900, 3 }, { 4000, 2 }, { 2000, 5 }, { 7000, 1 } }, cut);
            DataRow longest = result.Rows.Cast<DataRow>().Single(r => (r["加工项1根数或等长"] + "").StartsWith("7000:1"));
            Assert.Equal("9000", longest["定尺"] + "");   // only the longer stock holds it
        }
    }
}
