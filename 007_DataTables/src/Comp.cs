/*
 * Plans how to cut the required pieces, read from the 长度 and 数量 columns of an input table, out of
 * one or two stock bar lengths. It returns one row per cutting pattern, giving the leftover, stock
 * length, bar count and pieces. LastFunction parses the stock lengths and calls either the
 * single-stock 计算 or the two-stock 计算双根. Both planners keep the pieces in one list of model
 * objects and run fixed passes in order. Each pass lowers Num for the pieces it cuts, so later
 * passes see only what is left. Free length in a bar is filled greedily by 找匹配, and trial runs are
 * undone with 数据恢复.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace DataTables
{
    /// <summary>
    /// 切割算法新
    /// </summary>
    public class Comp
    {
        private DataTable dt=new DataTable();
        /// <summary>
        /// 据对应长度切割
        /// </summary>
        /// <param name="DataSource">材料体下料图表名表</param>
        /// <param name="values">对应长度</param>
        /// <param name="Type">两根材料相同长度时处理方式</param>
        /// <returns></returns>
        public DataTable LastFunction(DataTable DataSource, string values,string Type)
        {
            DataTable dt = new DataTable();
            int val = 0;
            int val2 = 0;
            // values holds one or two stock lengths separated by '/', and an empty side counts as
            // 0. For example, "6000/4000" gives val 6000 and val2 4000, "6000" or "6000/" gives
            // val2 0, and "/4000" gives val 0. int.Parse throws on any other non-numeric text.
            string[] arr = values.Split('/');
            val = int.Parse(arr[0].Length == 0 ? "0" : arr[0]);
            if (arr.Length > 1)
                val2 = int.Parse(arr[1].Length == 0 ? "0" : arr[1]);
            // The sum is larger than the larger length only when the smaller length is positive,
            // so two positive lengths go to the two-stock planner: 6000+4000 = 10000 > 6000. With
            // one side 0, as in 6000/0, the sum equals the larger length and the single-stock
            // branch runs on the nonzero length.
            if (val + val2 > (val2 > val ? val2 : val))
            {
                dt = 计算双根(DataSource, val, val2, Type);
            }
            else if ((val + val2) > 0)
            {
                dt = 计算(DataSource, val + val2);
            }
            // When both lengths are 0, neither planner runs and the returned table has no columns
            // and no rows.
            return dt;
        }

        /// <summary>
        ///排序
        /// </summary>
        /// <param name="list">排列前顺序</param>
        /// <returns>排列后顺序</returns>
        protected List<model> _排序(List<model> list)
        {
            // Longest pieces come first, and pieces of equal length keep their input order because
            // OrderByDescending is a stable sort.
            return list.OrderByDescending(d2 => d2.Name).ToList();
        }
        /// <summary>
        /// 计2 算两个短材料
        /// </summary>
        /// <param name="数据表">指定的材料</param>
        /// <param name="长度1">长度1</param>
        /// <param name="长度2">长度2</param>
        /// <param name="相同">两根材料相同长度时处理方式</param>
        /// <returns>2根材料切割方法明细列表表</returns>
        protected DataTable 计算双根(DataTable 数据表, int 长度1, int 长度2, String 相同)
        {
            // In the working table, column 1 is the stock length, 2 the number of bars cut with
            // this pattern, and 3 and 4 the first piece length and its total count. Indexes 5 and
            // 6 are added by 两端相加刚好, and further pairs by 添加对比 and 添加对比1.
            DataTable 结果 = new DataTable();
            结果.Columns.Add("状态", typeof(String));
            结果.Columns.Add("定尺", typeof(String));
            结果.Columns.Add("加1母根或等长", typeof(String));
            结果.Columns.Add("材料切1长度", typeof(String));
            结果.Columns.Add("材料切1根数或等长", typeof(String));
            // The two stock lengths are put in order, so the passes do not depend on which side of
            // the '/' each length came from.
            int 比较长 = 长度1 > 长度2 ? 长度1 : 长度2;
            int 比较短 = 长度1 < 长度2 ? 长度1 : 长度2;

            // Create a list of model.
            List<model> _01_list = new List<model>();
            // Every input row needs integer text in 长度 and 数量, because int.Parse throws on
            // anything else, including an empty cell.
            for (int i = 0; i < 数据表.Rows.Count; i++)
            {
                model _04_model = new model();
                _04_model.Name = int.Parse(数据表.Rows[i]["长度"].ToString());
                _04_model.Num = int.Parse(数据表.Rows[i]["数量"].ToString());
                _01_list.Add(_04_model);
            }

            // Order of passes: pieces equal to the longer stock, pieces only the longer stock can
            // hold, pieces equal to the shorter stock, exact pairs, per-length choice of stock,
            // and then leftover pieces.
            // A piece longer than the longer stock cannot be cut from either, so it stays out of
            // the plan.
            _01_list = _排序(_01_list.Where(d2 => d2.Name <= 比较长).ToList());
            var motherRoot1 = (from d2 in _01_list
                               where (d2.Name == 比较长 && d2.Num > 0)
                               orderby d2.Name descending
                               select d2).ToList();
            // A piece exactly as long as the longer stock takes one bar each, so bars and pieces
            // both equal Num. The count is then zeroed so that no later pass cuts or uses it
            // again.
            foreach (model _04_model in motherRoot1)
            {
                model _03_找到匹配定尺 = _04_model;
                if (_03_找到匹配定尺.Name == 比较长)
                {
                    DataRow dr = 结果.NewRow();
                    dr[0] = "";
                    dr[1] = 比较长;
                    dr[2] = _03_找到匹配定尺.Num;
                    dr[3] = _03_找到匹配定尺.Name;
                    dr[4] = _03_找到匹配定尺.Num;
                    结果.Rows.Add(dr);
                    _03_找到匹配定尺.Num = 0;
                }
            }
            // Pieces longer than the shorter stock can only come from the longer one. 添加对比 cuts as
            // many full bars of them as the count allows and fills each bar's leftover with
            // smaller pieces. It leaves Num modulo pieces-per-bar for the mixed passes.
            var subRoot = (from d2 in _01_list
                           where (d2.Num > 0 && d2.Name > 比较短)
                           orderby d2.Name descending
                           select d2).ToList();
            foreach (model _04_model in subRoot)
            {
                model _02_余料长度匹配 = _04_model;
                添加对比(_02_余料长度匹配, _01_list, 比较长, 结果);
            }
            // This pass runs after the longer-stock passes, so some pieces of exactly the shorter
            // length may already have been used as filler, and the query sees only what remains.
            var motherRoot2 = (from d2 in _01_list
                               where (d2.Name == 比较短 && d2.Num > 0)
                               orderby d2.Name descending
                               select d2).ToList();
            foreach (model _04_model in motherRoot2)
            {
                model _03_找到匹配定尺 = _04_model;
                if (_03_找到匹配定尺.Name == 比较短)
                {
                    DataRow dr = 结果.NewRow();
                    dr[0] = "";
                    dr[1] = 比较短;
                    dr[2] = _03_找到匹配定尺.Num;
                    dr[3] = _03_找到匹配定尺.Name;
                    dr[4] = _03_找到匹配定尺.Num;
                    结果.Rows.Add(dr);
                    _03_找到匹配定尺.Num = 0;
                }
            }
            // Exact pairs are searched for against the longer stock first and then the shorter
            // one. Each call reduces or zeroes the counts it pairs.
            结果 = 两端相加刚好(_01_list, 比较长, 结果);
            结果 = 两端相加刚好(_01_list, 比较短, 结果);
            // In the first mixed pass, every piece still wanted gets a trial full-bar pattern on
            // each stock length. The stock whose trial scores lower is then cut for real.
            var zhijie = (from d2 in _01_list
                          where (d2.Num > 0)
                          orderby d2.Name descending
                          select d2).ToList();
            foreach (model m in zhijie)
            {
                model _02_余料长度匹配 = m;
                // The count is checked again because filling for earlier pieces in this loop may
                // already have used this piece up.
                if (_02_余料长度匹配.Num > 0)
                {
                    List<string> resultA = new List<string>();
                    List<string> resultB = new List<string>();
                    // 余料对比 consumes filler pieces through 找匹配 while it scores, so 数据恢复 adds those
                    // counts back. Without this, the second trial and the real cut would see fewer
                    // pieces than are actually left.
                    resultA = 余料对比(_02_余料长度匹配, zhijie, 比较长);
                    if(resultA.Count==2)
                    {
                        数据恢复(resultA[0],zhijie);
                    }
                    resultB = 余料对比(_02_余料长度匹配, zhijie, 比较短);
                    if (resultB.Count == 2)
                    {
                        数据恢复(resultB[0], zhijie);
                    }
                    // The lower score wins, so a higher resultB (shorter stock) than resultA
                    // (longer stock) cuts the longer stock. For example, scores of 3100 for 6000
                    // and 2050 for 4000 cut the 4000 stock. On a tie, 相同 equal to "短料相同" picks the
                    // shorter stock and any other value picks the longer.
                    if(resultB.Count==2&&resultA.Count==2)
                    {
                        if (float.Parse(resultB[1]) > float.Parse(resultA[1]))
                        {
                            添加对比(_02_余料长度匹配, zhijie, 比较长, 结果);
                        }
                        else if (float.Parse(resultB[1]) < float.Parse(resultA[1]))
                        {
                            添加对比(_02_余料长度匹配, zhijie, 比较短, 结果);
                        }
                        else
                        {
                            if(相同=="短料相同")
                                添加对比(_02_余料长度匹配, zhijie, 比较短, 结果);
                            else
                                添加对比(_02_余料长度匹配, zhijie, 比较长, 结果);
                        }
                    }
                    else if (resultB.Count == 2 )
                    {
                        // When only one stock's trial returned a score, because the count is below
                        // one bar's worth on the other stock, that stock is cut. When neither
                        // returned a score, the piece waits for the next pass.
                        添加对比(_02_余料长度匹配, zhijie, 比较短, 结果);
                    }
                    else if (resultA.Count == 2)
                    {
                        添加对比(_02_余料长度匹配, zhijie, 比较长, 结果);
                    }
                  
                }
            }
            // The second mixed pass handles what full bars could not. Each remaining length gets
            // one bar holding Num modulo pieces-per-bar of it, with the leftover filled by smaller
            // pieces. Stock is chosen by the same trial, restore and compare steps.
            var zhijie1 = (from d2 in _01_list
                           where (d2.Num > 0)
                           orderby d2.Name descending
                           select d2).ToList();

            foreach (model m in zhijie1)
            {
                model _02_余料长度匹配 = m;
                if (_02_余料长度匹配.Num > 0)
                {
                    List<string> resultA = new List<string>();
                    List<string> resultB = new List<string>();
                    resultA = 余料对比1(_02_余料长度匹配, zhijie1, 比较长);
                    if (resultA.Count == 2)
                    {
                        数据恢复(resultA[0], zhijie1);
                    }
                    resultB = 余料对比1(_02_余料长度匹配, zhijie1, 比较短);
                    if (resultB.Count == 2)
                    {
                        数据恢复(resultB[0], zhijie1);
                    }
                    if (resultB.Count == 2 && resultA.Count == 2)
                    {
                        if (float.Parse(resultB[1]) > float.Parse(resultA[1]))
                        {
                            添加对比1(_02_余料长度匹配, zhijie1, 比较长, 结果);
                        }
                        else if (float.Parse(resultB[1]) < float.Parse(resultA[1]))
                        {
                            添加对比1(_02_余料长度匹配, zhijie1, 比较短, 结果);
                        }
                        else
                        {
                            if(相同=="长料相同")
                                添加对比1(_02_余料长度匹配, zhijie1, 比较短, 结果);
                            else
                                添加对比1(_02_余料长度匹配, zhijie1, 比较长, 结果);
                        }
                    }
                    else if (resultB.Count == 2)
                    {
                        添加对比1(_02_余料长度匹配, zhijie1, 比较短, 结果);
                    }
                    else if (resultA.Count == 2)
                    {
                        添加对比1(_02_余料长度匹配, zhijie1, 比较长, 结果);
                    }
                }
            }
            // Flattens the working table into four columns: status, stock length, bar count, and
            // one text that lists every piece as length:count joined by '+'.
            DataTable output = new DataTable();
            output.Columns.Add("状态", typeof(string));
            output.Columns.Add("定尺", typeof(string));
            output.Columns.Add("加工项1", typeof(string));
            output.Columns.Add("加工项1根数或等长", typeof(string));
            foreach (DataRow dr in 结果.Rows)
            {
                DataRow dr1 = output.NewRow();
                dr1[0] = dr[0];
                dr1[1] = dr[1];
                dr1[2] = dr[2];
                // Pairs start at index 3 and are read until the first empty length. This works
                // because every writer fills the lowest free pair first. For example, cells 2500,
                // 2, 3500, 2 become "2500:2+3500:2".
                for(int i=3;i<结果.Columns.Count;i=i+2)
                {
                    if(!string.IsNullOrEmpty(dr[i].ToString()))
                    {
                        dr1[3] = dr1[3] + "+" + dr[i].ToString() + ":" + dr[i + 1].ToString();
                    }
                    else
                    {
                        break;
                    }
                }
                // The built text starts with "+" because the empty starting cell adds nothing, so
                // the leading "+" and any spaces are trimmed.
                dr1[3] = dr1[3].ToString().TrimStart(' ').TrimStart('+').TrimStart(' ');
                output.Rows.Add(dr1);
            }

            // Sorts by status as a string, so empty status comes first. CopyToDataTable throws
            // InvalidOperationException when there are no rows, so an empty plan is returned as it is.
            return output.Rows.Count == 0 ? output : output.Select("", "状态 ASC").CopyToDataTable();
        }
        /// <summary>
        /// Cuts the part of a count that does not fill a whole bar. Here a is pieces per bar, b is
        /// the bar's leftover and dd is m.Num mod a. One bar carries dd pieces, and its free length
        /// v = b + (a − dd)·m.Name goes to 找匹配. For example, stock 6000 and piece 1900 with Num 1
        /// give a 3, b 300, dd 1 and v 4100. The final leftover goes to the status with a trailing
        /// "+" unless it is 0. Nothing happens when Num is a multiple of a.
        /// </summary>
        protected void 添加对比1(model m, List<model> listout, int value, DataTable 结果)
        {
            int a = value / m.Name;
            int b = value % m.Name;
            int dd = m.Num  % a;
            if(dd>0)
            {
                DataRow dr = 结果.NewRow();
                dr[1] = value;
                dr[2] = 1;
                dr[3] = m.Name;
                dr[4] = dd;
                m.Num = m.Num - dd;
                int v = b + (a - dd) * m.Name;
                string[] resultA = 找匹配(listout, v);
                if (resultA[1].ToString().Trim() != "0")
                    dr[0] = resultA[1] + "+";
                List<string[]> resultB = 辅助处理(resultA[0]);
                for (int j = 0; j < resultB.Count; ++j)
                {
                    // 判断结果表 returns the first empty cell from index 3. A result of 0 means every
                    // pair is taken, so a new 加工项/根数或等长 pair is appended, named after half the
                    // column count (7 columns give pair 3), and written at 5 + 2j and 6 + 2j.
                    int index = 判断结果表(dr, 结果.Columns.Count);
                    if (index == 0)
                    {
                        String ColidName = (结果.Columns.Count / 2).ToString();
                        结果.Columns.Add("加工项" + ColidName, typeof(String));
                        结果.Columns.Add("根数或等长" + ColidName, typeof(String));
                        dr[4 + j * 2 + 1] = resultB[j][0];
                        dr[4 + j * 2 + 2] = resultB[j][1];
                    }
                    else
                    {
                        dr[index] = resultB[j][0];
                        dr[index + 1] = resultB[j][1];
                    }
                }
                结果.Rows.Add(dr);
            }
        }
        /// <summary>
        /// A dry run of 添加对比1 used to choose a stock. It writes no row and leaves m.Num unchanged,
        /// but it does consume filler through 找匹配. It returns an empty list when Num is a multiple
        /// of a. Otherwise it returns the consumed text, for 数据恢复, and a score equal to the single
        /// bar's final leftover plus the stock length. For example, a leftover of 50 on 6000 stock
        /// scores 6050.
        /// </summary>
        protected List<string> 余料对比1(model m, List<model> listout, int value)
        {
            int a = value / m.Name;
            int b = value % m.Name;
            int dd = m.Num  % a;
            List<string> reslut = new List<string>();
            if(dd>0)
            {
                
                int v = b + (a - dd) * m.Name;
                string nn = "";
                List<string[]> resultB = new List<string[]>();
                String resultA = null;
                string[] nnn = 找匹配(listout, v);
                string[] resultC = new string[2] { nnn[1].ToString(), "1" };
                resultB.Add(resultC);
                resultA += nnn[0].ToString();
                List<string[]> ss = 辅助处理(nnn[0]);
                reslut.Add(resultA);
                resultB = 重复合并(resultB);
                foreach (string[] s in resultB)
                {
                    if(s[0].ToString()!="0")
                        nn += (nn==""?"":"+") + s[0].ToString()+ "*" + s[1];
                }
                nn=nn.TrimEnd('+').TrimStart(' ');
                // DataTable.Compute evaluates the built arithmetic text, which contains only
                // digits and the operators *, + and /.
                string rr=new System.Data.DataTable().Compute((nn==""?"0":nn)+"+"+ value.ToString()+"/1", "").ToString();
                reslut.Add(rr);
            }
            return reslut;

        }



        /// <summary>
        /// Adds back the counts recorded in a 'length|count@' text. Each length is matched against
        /// the first list item whose Name prints the same. A null or empty text restores nothing.
        /// For example, "400|1@400|1@150|1@" adds 2 to the 400 piece and 1 to the 150 piece.
        /// </summary>
        protected void 数据恢复(String 结果, List<model> listout)
        {
            List<string[]> 返回 = new List<string[]>();
            if (!string.IsNullOrEmpty(结果))
                返回 = 辅助处理(结果);
            foreach (string[] s in 返回)
            {
                foreach (model c2c in listout)
                {
                    if (c2c.Name.ToString() == s[0])
                    {
                        c2c.Num += int.Parse(s[1]);
                        break;
                    }
                }
            }
        }
        /// <summary>
        /// 添加匹配
        /// </summary>
        /// <param name="m">小料</param>
        /// <param name="value">匹配值</param>
        /// <param name="结果">结果集</param>
        /// <returns>结果集</returns>
        protected DataTable 添加对比(model m, List<model> listout, Int32 value, DataTable 结果)
        {  
             // z is how many pieces fit in one bar, b is the leftover per bar, and rptint is the
             // number of full bars the count allows. For example, stock 6000 and piece 1900 with
             // Num 7 give z 3, b 300 and rptint 2. The row then shows 2 bars and 6 pieces, Num
             // drops to 1, and each bar's 300 is filled separately.
             int z = value / m.Name;
            int b = value % m.Name;
            //匹配成功的个数
            int rptint = m.Num / z;
            if (rptint > 0)
            {
                //定一行
                DataRow dr = 结果.NewRow();
                dr[1] = value;
                dr[2] = rptint;
                dr[3] = m.Name;
                dr[4] = rptint * z;
                m.Num = m.Num - rptint * z;
                //添加该行所有匹配内容
                List<string[]> rptstr = new List<string[]>();
                List<string[]> Thelist = new List<string[]>();
                string resultstr=null;
                // Each bar is filled on its own call, so later bars see counts already lowered by
                // earlier ones and may get different filler or a different leftover.
                for (int i = 0; i < rptint; ++i)
                {
                    string[] rptStringArr = 找匹配(listout, b);
                    string[] str = new string[2] { rptStringArr[1].ToString() ,"1"};
                    rptstr.Add(str);
                    resultstr += rptStringArr[0].ToString();
                }
                if (!string.IsNullOrEmpty(resultstr))
                   Thelist= 辅助处理(resultstr);
                // Leftovers are merged by value, so the status reads leftover|bars; for example,
                // two bars both ending at 50 give "50|2". A leftover of 0 is dropped by 重复合并 and
                // never shows.
                rptstr = 重复合并(rptstr);
                foreach (string[] s in rptstr)
                {
                    if(s[0].ToString()!="0")
                        dr[0] = dr[0] + s[0].ToString() + "|" + s[1] +"+";
                }
                dr[0]=dr[0].ToString().TrimEnd('+').TrimStart(' ');
                // 添加 查询结果
                for (int j = 0; j < Thelist.Count; ++j)
                {
                    // Filler pairs go into the first free pair slot, or into a newly appended pair
                    // at 5 + 2j when every slot is taken.
                    int index = 判断结果表(dr, 结果.Columns.Count);
                    if (index == 0)
                    {
                        String ColidName = (结果.Columns.Count / 2).ToString();
                        结果.Columns.Add("加工项" + ColidName , typeof(String));
                        结果.Columns.Add("根数或等长" + ColidName, typeof(String));
                        dr[4 + j * 2 + 1] = Thelist[j][0];
                        dr[4 + j * 2 + 2] = Thelist[j][1];
                    }
                    else
                    {
                        dr[index] = Thelist[j][0];
                        dr[index + 1] = Thelist[j][1];
                    }
                 }
                结果.Rows.Add(dr);
            }
            return 结果;
        }
        /// <summary>
        /// A dry run of 添加对比 that returns an empty list when rptint is 0, meaning fewer pieces than
        /// fit in one bar. The score is the sum of leftover × bars plus stock length / bars. For
        /// example, 2 bars on 6000 stock, each ending at 50, give "50*2+6000/2" = 3100, so less
        /// waste and more bars per pattern both lower the score.
        /// </summary>
        protected List<string> 余料对比(model m, List<model> listout, Int32 value)
        {
            int z = value / m.Name;
            int b = value % m.Name;
            int rptint = m.Num / z;
            List<string> reslut=new List<string>();
            if (rptint > 0)
            {
                string nn = "";
                List<string[]> rptstr = new List<string[]>();
                String resultstr = null;
                for (int i = 0; i < rptint; ++i)
                {
                    string[] rptStringArr = 找匹配(listout, b);
                    string[] str = new string[2] { rptStringArr[1].ToString(), "1"};
                    rptstr.Add(str);
                    resultstr += rptStringArr[0].ToString();
                }
                reslut.Add(resultstr);
                rptstr = 重复合并(rptstr);
                foreach (string[] s in rptstr)
                {
                    if (s[0].ToString() != "0")
                        nn += (nn == "" ? "" : "+") + s[0].ToString() + "*" + s[1];
                }
                nn = nn.TrimEnd('+').TrimStart(' ');
                string rr = new System.Data.DataTable().Compute((nn == "" ? "0" : nn) + "+" + value.ToString() + "/" + rptint.ToString(), "").ToString();
               reslut.Add(rr);
            }
            return reslut;
        }
        /// <summary>
        /// A two-pointer search for pairs of different lengths that add up exactly to value. index
        /// starts at the longest candidate and index1 at the shortest. A short sum moves index1 to
        /// a longer piece, and a long sum moves index to a shorter one. A match cuts min(count)
        /// bars holding one of each piece and zeroes the smaller count. Both pointers then move, so
        /// each length pairs at most once per call and never with itself.
        /// </summary>
        protected DataTable 两端相加刚好(List<model> listout, Int32 value, DataTable 结果)
        {
            var isSelft1 = (from d2 in listout
                            where (d2.Name < value && d2.Num > 0)
                            orderby d2.Name descending
                            select d2).ToList();
            int index = 0;
            int index1 = isSelft1.Count - 1;
            // Makes sure the second pair exists at indexes 5 and 6. The second call finds 7
            // columns and adds nothing.
            if (结果.Columns.Count < 6)
            {
                结果.Columns.Add("加工项2", typeof(string));
                结果.Columns.Add("加工项2根数或等长", typeof(string));
            }
            while (index < index1)
            {
                // The row is filled before the comparison, but it is only added on an exact match.
                DataRow dr = 结果.NewRow();
                dr[0] = "";
                dr[1] = value;
                dr[2] = isSelft1[index1].Num;
                dr[3] = isSelft1[index].Name;
                dr[4] = isSelft1[index].Num;
                dr[5] = isSelft1[index1].Name;
                dr[6] = isSelft1[index1].Num;
                // Example for 6000 with 3500×2, 2500×5 and 1000×4. First, 3500+1000 < 6000, so
                // index1 moves to 2500. Then 3500+2500 = 6000 gives a row of 2 bars, 2500 keeps 3
                // and 3500 drops to 0. The pointers then cross and the loop ends.
                if (isSelft1[index].Name + isSelft1[index1].Name < value)
                {
                    index1--;
                }
                else if (isSelft1[index].Name + isSelft1[index1].Name == value)
                {
                    if ((isSelft1[index1].Num - isSelft1[index].Num) == 0)
                    {
                        isSelft1[index].Num = 0;
                        isSelft1[index1].Num = 0;
                    }
                    else if ((isSelft1[index1].Num - isSelft1[index].Num) > 0)
                    {
                        dr[2] = isSelft1[index].Num;
                        dr[4] = isSelft1[index].Num;
                        dr[6] = isSelft1[index].Num;
                        isSelft1[index1].Num = isSelft1[index1].Num - isSelft1[index].Num;
                        isSelft1[index].Num = 0;
                    }
                    else
                    {
                        dr[2] = isSelft1[index1].Num;
                        dr[4] = isSelft1[index1].Num;
                        dr[6] = isSelft1[index1].Num;
                        isSelft1[index].Num = isSelft1[index].Num - isSelft1[index1].Num;
                        isSelft1[index1].Num = 0;
                    }
                    结果.Rows.Add(dr);
                    index++;
                    index1--;
                }
                else
                {
                    index++;
                }
            }
            return 结果;
        }

        /// <summary>
        /// 计算 结果表
        /// </summary>
        /// <param name="数据表">数据表</param>
        /// <param name="value">对应长度</param>
        /// <returns>结果集</returns>
        public DataTable 计算(DataTable 数据表, int value)
        {
            // The single-stock working table has no stock-length column. Index 1 is the bar count,
            // 2 and 3 are the first piece and its count, and 4 and 5 are the second. The stock
            // length is added only in the output.
            DataTable 结果 = new DataTable();
            结果.Columns.Add("状态", typeof(String));
            结果.Columns.Add("定尺", typeof(String));
            结果.Columns.Add("加工项1", typeof(String));
            结果.Columns.Add("加工项1根数或等长", typeof(String));
           

            // Create a list of model.
            List<model> _01_list = new List<model>();
            for (int i = 0; i < 数据表.Rows.Count; i++)
            {
                model _04_model = new model();
                _04_model.Name = int.Parse(数据表.Rows[i]["长度"].ToString());
                _04_model.Num = int.Parse(数据表.Rows[i]["数量"].ToString());
                _01_list.Add(_04_model);
            }

            // A piece longer than the stock cannot be cut from it, so it stays out of the plan.
            _01_list = _排序(_01_list.Where(d2 => d2.Name <= value).ToList());
            var motherRoot1 = (from d2 in _01_list
                               where (d2.Name == value && d2.Num>0)
                               orderby d2.Name descending
                               select d2).ToList();
            //目标长度相同
            foreach (model _04_model in motherRoot1)
            {
                model _03_找到匹配定尺 = _04_model;
                if (_03_找到匹配定尺.Name == value)
                {
                    // Each piece equal to the stock fills a bar by itself, so the bars and the
                    // piece count are both Num.
                    DataRow dr = 结果.NewRow();
                    dr[0] = "";
                    dr[1] = _03_找到匹配定尺.Num;
                    dr[2] = _03_找到匹配定尺.Name;
                    dr[3] = _03_找到匹配定尺.Num;
                    结果.Rows.Add(dr);
                    _03_找到匹配定尺.Num = 0;
                }
            }

            var subRoot = (from d2 in _01_list
                           where (d2.Num > 0 && d2.Name < value)
                           orderby d2.Name descending
                           select d2).ToList();
            //两边组合
            int ascRecord1 = 0;
            int descRecord1 = subRoot.Count - 1;
            结果.Columns.Add("加工项2", typeof(String));
            结果.Columns.Add("加工项2根数或等长", typeof(String));
            // The same exact-pair search as in 两端相加刚好, on pieces shorter than the stock, written
            // inline for this table's column layout.
            while (ascRecord1 < descRecord1)
            {
                DataRow dr = 结果.NewRow();
                dr[0] = "";
                dr[1] = subRoot[descRecord1].Num;
                dr[2] = subRoot[ascRecord1].Name;
                dr[3] = subRoot[ascRecord1].Num;
                dr[4] = subRoot[descRecord1].Name;
                dr[5] = subRoot[descRecord1].Num;
                dr[4] = subRoot[descRecord1].Name;
                if (subRoot[ascRecord1].Name + subRoot[descRecord1].Name < value)
                {
                    descRecord1--;
                }
                else if (subRoot[ascRecord1].Name + subRoot[descRecord1].Name == value)
                {
                    if ((subRoot[descRecord1].Num - subRoot[ascRecord1].Num) == 0)
                    {
                        subRoot[ascRecord1].Num = 0;
                        subRoot[descRecord1].Num = 0;
                    }
                    else if ((subRoot[descRecord1].Num - subRoot[ascRecord1].Num) > 0)
                    {
                        dr[1] = subRoot[ascRecord1].Num;
                        dr[3] = subRoot[ascRecord1].Num;
                        dr[5] = subRoot[ascRecord1].Num;
                        subRoot[descRecord1].Num = subRoot[descRecord1].Num - subRoot[ascRecord1].Num;
                        subRoot[ascRecord1].Num = 0;
                    }
                    else
                    {
                        dr[1] = subRoot[descRecord1].Num;
                        dr[3] = subRoot[descRecord1].Num;
                        dr[5] = subRoot[descRecord1].Num;
                        subRoot[ascRecord1].Num = subRoot[ascRecord1].Num - subRoot[descRecord1].Num;
                        subRoot[descRecord1].Num = 0;
                    }
                    结果.Rows.Add(dr);
                    ascRecord1++;
                    descRecord1--;
                }
                else
                {
                    ascRecord1++;
                }
            }
            // Everything still wanted, longest first, is cut as full bars and then one partial bar
            // per length. 找匹配 works on the whole list, so later entries in this snapshot may
            // already be used up, which the Num > 0 check skips.
            var motherRoot2 = (from d2 in _01_list
                               where (d2.Num > 0)
                               orderby d2.Name descending
                               select d2).ToList();
            foreach (model _04_model in motherRoot2)
            {
                model _03_找到匹配定尺 = _04_model;
                DataRow dr;
                if (_03_找到匹配定尺.Num > 0)
                {
                    // This computes z pieces per bar, b leftover per bar, rptint full bars, and
                    // rptn pieces left for one extra bar. For example, stock 6000 and piece 1900
                    // with Num 7 give z 3, b 300, rptint 2 and rptn 1.
                    int z = value / _03_找到匹配定尺.Name;
                    int b = value % _03_找到匹配定尺.Name;
                    //匹配成功的个数
                    int rptint = _03_找到匹配定尺.Num / z;
                    int rptn = _03_找到匹配定尺.Num % z;
                    if (rptint > 0)
                    { 
                        //定一行
                        dr = 结果.NewRow();
                        dr[1] = rptint;
                        dr[2] = _03_找到匹配定尺.Name;
                        dr[3] = rptint * z;
                        _03_找到匹配定尺.Num = _03_找到匹配定尺.Num - rptint * z;
                        //添加该行所有匹配内容
                        List<string[]> rptstr = new List<string[]>();
                        List<string[]> Thelist = new List<string[]>();
                        string resultstr=null;
                        for (int i = 0; i < rptint; ++i)
                        {
                            string[] rptStringArr = 找匹配(_01_list, b);
                            string[] str = new string[2] { rptStringArr[1].ToString(), "1" };
                            rptstr.Add(str);
                            resultstr += rptStringArr[0].ToString();
                        }
                        if (!string.IsNullOrEmpty(resultstr))
                            Thelist = 辅助处理(resultstr);
                         rptstr = 重复合并(rptstr);
                        foreach (string[] s in rptstr)
                        {
                            if(s[0].ToString()!="0")
                                dr[0] = dr[0] + s[0].ToString() + "|" + s[1] +"+";
                        }
                        dr[0] = dr[0].ToString().TrimEnd('+').TrimStart(' ');

                        // 添加 查询结果
                        for (int j = 0; j < Thelist.Count; ++j)
                        {
                            int index = 判断结果表(dr, 结果.Columns.Count);
                            if (index == 0)
                            {
                                // New pair names use half the column count at the moment of each
                                // Add. From 6 columns, both names become pair 3, and the values
                                // are then written by name into that pair.
                                结果.Columns.Add("加工项" + (结果.Columns.Count / 2), typeof(String));
                                结果.Columns.Add("根数或等长" + (结果.Columns.Count / 2), typeof(String));
                                dr["加工项" + (结果.Columns.Count / 2- 1).ToString()] = Thelist[j][0];
                                dr["根数或等长" + (结果.Columns.Count / 2- 1).ToString()] = Thelist[j][1];
                            }
                            else
                            {
                                dr[index] = Thelist[j][0];
                                dr[index + 1] = Thelist[j][1];
                            }
                        }
                        结果.Rows.Add(dr);
                    }
                    // The partial bar holds rptn pieces, and its free length is v = b + (z −
                    // rptn)·Name, which is 300 + 2·1900 = 4100 with the numbers above. 找匹配 fills
                    // it, and a nonzero final leftover goes to the status with a trailing "+".
                    if (rptn>0)
                    {
                        //加余数 + 1根
                        dr = 结果.NewRow();
                        dr[1] = 1;
                        dr[2] = _03_找到匹配定尺.Name;
                        dr[3] = rptn;
                        _03_找到匹配定尺.Num = _03_找到匹配定尺.Num - rptn;
                        int v = b + (z - rptn) * _03_找到匹配定尺.Name;
                        string[] resultA = 找匹配(_01_list, v);
                        if (resultA[1].ToString().Trim() != "0")
                            dr[0] = resultA[1] + "+";
                        List<string[]> resultB = 辅助处理(resultA[0]);
                        for (int j = 0; j < resultB.Count; ++j)
                        {
                            int index = 判断结果表(dr, 结果.Columns.Count);
                            if (index == 0)
                            {
                                结果.Columns.Add("加工项" + (结果.Columns.Count / 2), typeof(String));
                                结果.Columns.Add("根数或等长" + (结果.Columns.Count / 2), typeof(String));
                                dr["加工项" + (结果.Columns.Count / 2 - 1).ToString()] = resultB[j][0];
                                dr["根数或等长" + (结果.Columns.Count / 2 - 1).ToString()] = resultB[j][1];
                            }
                            else
                            {
                                dr[index] = resultB[j][0];
                                dr[index + 1] = resultB[j][1];
                            }
                        }
                        结果.Rows.Add(dr);
                    }
                }
            }

            //显示输出

            DataTable output = new DataTable();
            output.Columns.Add("状态", typeof(String));
            output.Columns.Add("定尺", typeof(String));
            output.Columns.Add("加工项1", typeof(String));
            output.Columns.Add("加工项1根数或等长", typeof(String));
            foreach (DataRow dr in 结果.Rows)
            {
                DataRow dr1 = output.NewRow();
                dr1[0] = dr[0];
                // Rows in this layout carry no stock length, so the single stock value fills that
                // column for every row.
                dr1[1] = value;
                dr1[2] = dr[1];
                // Pairs start at index 2 here and stop at the first empty length, giving text such
                // as "2500:2+3500:2".
                for(int i=2;i < 结果.Columns.Count;i=i+2)
                {
                    if (!string.IsNullOrEmpty(dr[i].ToString()))
                    {
                        dr1[3] = dr1[3] + "+" + dr[i].ToString() + ":" + dr[i + 1].ToString();
                    }
                    else
                        break;
                }
                    dr1[3] = dr1[3].ToString().TrimStart(' ').TrimStart('+').TrimStart(' ');
                output.Rows.Add(dr1);
            }
            // Unlike 计算双根, the rows keep the order in which the passes added them.
            return output ;
        }


        /// <summary>
        /// 获取重复的数据并且 合并
        /// </summary>
        /// <param name="返回">查询结果</param>
        /// <returns>返回合并</returns>
        public List<string[]> 重复合并(List<string[]> 返回)
        {
            // Merges entries that share key [0] into the first one, summing the counts in [1].
            // Later duplicates are marked "0" in place, so the input arrays are changed, and every
            // entry keyed "0" is dropped. For example, [50,1], [50,1], [0,1] becomes [50,2].
            // Counts must parse as int.
            List<string[]> resultA = new List<string[]>();
            for (int i = 0; i < 返回.Count; ++i)
            {
                if (返回[i][0] != "0")
                {
                    for (int j = i + 1; j < 返回.Count; ++j)
                    {
                        if (返回[i][0] == 返回[j][0])
                        {
                            返回[i][1] = (int.Parse(返回[i][1].ToString()) + int.Parse(返回[j][1].ToString())).ToString();
                            返回[j][0] = "0";
                        }
                    }
                    resultA.Add(返回[i]);
                }
            }
            return resultA;
        }
        /// <summary>
        /// 匹配 余料
        /// </summary>
        /// <param name="余料长度"></param>
        /// <returns>匹配情况</returns>
        private String[] 找匹配(List<model> listout,int 余料长度)
        {
            //余料长度 与小于等于他且数量不为0的材料
            var findNear = (from d2 in listout
                            where (d2.Name <=  余料长度 && d2.Num > 0)
                            orderby d2.Name descending
                            select d2).ToList();
            // A greedy recursive fill of a free length. It takes the longest piece that still
            // fits, then fills the rest of the length the same way, lowering the counts it uses.
            // It returns [0], the pieces used as 'length|count@' segments, and [1], the final
            // unfilled length. When nothing is short enough, it returns an empty [0] and the
            // length itself.
            String[] str = new string[2] { "", 余料长度.ToString() };
            if (findNear.Count > 0)
            {
                int z= 余料长度 / findNear[0].Name;
                int b = 余料长度 % findNear[0].Name;
                //匹配成功的个数
                int rptint = findNear[0].Num / z;
                int rptn = findNear[0].Num % z;
                // rptn > 0 means the count is not a multiple of z, so only rptn pieces are taken
                // and the next call fills the rest. For example, 1000 with 400×3 and 150×5 takes
                // one 400, leaving 600; then one 400, leaving 200; then one 150, leaving 50. The
                // result is "400|1@400|1@150|1@" and "50".
                if (rptn>0)
                {
                    str[0] += findNear[0].Name + "|" + rptn + "@";
                    findNear[0].Num =findNear[0].Num - rptn;//这包里所剩余的数量
                    int v = 余料长度 - rptn * findNear[0].Name;//下一个组的长度
                    str[1] += v.ToString();
                    String[] s = 找匹配(listout, v);
                    str[0] += s[0];
                    str[1] = s[1];
                }
                else
                {
                    str[0] += findNear[0].Name + "|" + z + "@";
                    str[1] = b.ToString();
                    findNear[0].Num = findNear[0].Num - z;//切m根后所剩余的数量
                    if (b > 0)
                    {
                        String[] s = 找匹配(listout, b);//余数匹配
                        str[0] += s[0];
                        str[1] = s[1];
                    }
                }
            }
            return str;
        }
        /// <summary>
        /// 查找第一个为空的储存位置
        /// </summary>
        /// <param name="dr">结果集</param>
        /// <returns>位置</returns>
        private int 判断结果表(DataRow dr,int 长度)
        {
            // Searches indexes 3 to 长度 − 2 for the first cell that prints empty, so a hit always
            // has a partner column at index + 1. It returns 0 when no cell is free, which callers
            // treat as the signal to append a pair.
            int result = 0;
            for (int i = 3; i < 长度-1; i++)
            {
                if (dr[i].ToString() == "")
                {
                    result = i;
                    break;
                }
            }
            return result;
        }
        private List<string[]> 辅助处理(string 待处理的字符串)
        {
            // Parses 'length|count@' text into merged [length, count] pairs. The trailing '@'
            // leaves an empty last segment, which the loop skips, and an empty text yields no
            // pairs. For example, "400|1@400|1@150|1@" gives [400,2] and [150,1].
            List<string[]> result = new List<string[]>();
           String[] str = 待处理的字符串.Split('@');
            for (int i = 0; i < str.Length - 1; i++)
            {
                string str1 = str[i];
                string[] str2 = str1.Split('|');
                string[] _02_1 = new string[2] { str2[0], str2[1] };
                result.Add(_02_1);
            }
            return 重复合并(result);
        }
    }
}
