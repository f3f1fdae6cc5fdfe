using System.Collections.Generic;
using System.Linq;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// One row of the rebar table: number, grade and diameter, count, lengths, the two ends'
    /// bends (a kind and its lengths, as "B", "150") and a note.
    /// </summary>
    class JianTu
    {
        public string BH = "";
        public string BZ = "";
        public JB_ZJ JB;
        public int SL;
        public int Cang;
        public string[] LEN, LWG, RWG;

        string Key()
        {
            return string.Join("|", BH, BZ, JB, string.Join(",", LEN ?? new string[0]), string.Join(",", LWG ?? new string[0]), string.Join(",", RWG ?? new string[0]));
        }

        /// <summary>Rows alike in all but their count become one row with the counts added; other rows stay.</summary>
        public static List<object> MergeJianTu(List<object> rows)
        {
            var res = new List<object>();
            var seen = new Dictionary<string, JianTu>();
            foreach (var o in rows)
            {
                var t = o as JianTu;
                JianTu first;
                if (t != null && seen.TryGetValue(t.Key(), out first))
                    first.SL += t.SL;
                else
                {
                    if (t != null)
                        seen[t.Key()] = t;
                    res.Add(o);
                }
            }
            return res;
        }

        /// <summary>
        /// Sends the rows to the schedule program through Grand's BookOutput: JianTu rows, and table
        /// rows as BookOutputF gives them (name, shape, lengths, spec, count "n" or "n*m", note).
        /// </summary>
        public static void WriteJianTuList(List<object> rows)
        {
            var b = new BookOutput();
            foreach (var o in rows)
            {
                var r = o as string[];
                if (r != null)
                {
                    b.Start();
                    b.AddBH(r[0]);
                    b.JBZJ = r[3];
                    var n = r[4].Split('*');
                    b.SL = (int)Text.Val(n[0]);
                    b.JSL = n.Length > 1 ? (int)Text.Val(n[1]) : 0;
                    b.BeiZhu = r[5];
                    AddLengths(b, r[2].Split(';'));
                    b.End();
                }
                var t = o as JianTu;
                if (t == null)
                    continue;
                b.Start();
                b.AddBH(t.BH);
                b.JBZJ = new JB_2ZJ(t.JB.JB, t.JB.ZJ);
                b.SL = t.SL;
                b.BeiZhu = t.BZ;
                AddLengths(b, t.LEN ?? new string[0]);
                if (t.LWG != null && t.LWG.Length > 0)
                    b.SetLwg(t.LWG[0], t.LWG.Skip(1).Select(x => (int)Text.Val(x)).ToArray());
                if (t.RWG != null && t.RWG.Length > 0)
                    b.SetRwg(t.RWG[0], t.RWG.Skip(1).Select(x => (int)Text.Val(x)).ToArray());
                b.End();
            }
            b.SendOut();
        }

        static void AddLengths(BookOutput b, string[] lens)
        {
            foreach (var s in lens)
            {
                string v = s;
                var len = SLength.Extract(ref v);
                if (len != null)
                    b.AddLength(len.Value);
            }
        }
    }

    /// <summary>
    /// The rebar table: the rows of the selected entities that go in the book, the numbered
    /// labels' merged rows, then a row per multi-line or sleeve.
    /// </summary>
    static class OutLiaoBiaoTool
    {
        internal static void Draw(Editor t)
        {
            var pr = t.SelectEntityS("选择要统计的钢筋编号", e => e is SteelFenBu || e is MultiLines || e is RingSleeve);
            if (pr.Status != PromptStatus.OK)
                return;
            var rows = new List<object>();
            var book = new BookOutput();
            foreach (var e in pr.Value)
            {
                if (e is SteelFenBu)
                    ((SteelFenBu)e).GetLiaoBiao(rows);
                else if (e is MultiLines)
                    ((MultiLines)e).SendOut(book);
                else
                    ((RingSleeve)e).SendOut(book);
            }
            JianTu.WriteJianTuList(JianTu.MergeJianTu(rows));
            book.SendOut();
        }
    }
}
