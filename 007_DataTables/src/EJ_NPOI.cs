/*
 * Builds .xls workbooks with NPOI from DataTables or DataGridViews, and turns Excel worksheets
 * back into saved E_Table files. The export methods all go the same way through the NPOI_Edit
 * helper: CreateBook, SetFileBase, then CreateSheet and PrintSetup for each sheet, then cell
 * writes, Save, and finally Process.Start on the output folder. The largest export also draws
 * vector diagrams and embedded bitmaps into cells and can add a cover sheet or a statistics sheet
 * after the data sheets. The import methods share one static workbook: OpenExcel must succeed
 * before the sheets are read. Each sheet that passes the header checks is saved as a .5e file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing;
using System.IO;
using System.IO;
using System.Windows.Forms;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

using toxls;
using Publics;
using Ediagram;
using NPOI;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

namespace DataTables
{
    /// <summary>
    /// One instance owns one NPOI_Edit, so each instance builds one workbook at a time. Every
    /// export method starts a new book before it writes, so calls on the same instance do not mix
    /// sheets.
    /// </summary>
    public class EJ_NPOI
    {
        /// <summary>
        /// Holds the workbook and the current sheet that every cell, merge, picture and print call
        /// in the export methods writes to.
        /// </summary>
        NPOI_Edit NE;
        /// <summary>
        /// Set by CreateBitmap to the most recently parsed diagram; later calls overwrite it.
        /// </summary>
        List_diagram lis;

        /// <summary>
        /// Static, so it is shared by all instances. OpenExcel replaces it, and both static import
        /// methods then read their sheets from it.
        /// </summary>
        static IWorkbook myWorkbook;   //Excel文件流

        /// <summary>
        /// Creating the helper here is all the setup an export needs; the workbook itself is
        /// created later by each export method.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public EJ_NPOI()
        {
            NE = new NPOI_Edit();
        }

        #region 图纸运单
        //将数据表导出至Excel  
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void gangjinmingxibiao(List<DataTable> list_table, List<string> list_fileName, List<string> list_colName, List<string> list_colHead, List<int> list_colWidth, ArrayList arrL = null)
        {
            // Writes one sheet per DataTable. list_fileName[i] names table i, and list_colName,
            // list_colHead and list_colWidth describe the same columns by position. Rows are
            // written from sheet row 3 down, under a title row, a unit/period row and a header
            // row. If adding any picture fails, the method returns without saving.
            NE.CreateBook();
            NE.SetFileBase(NE.myBook);

            #region 
            // These are declared outside the loop, so after the loop they still hold the last
            // table's firm, project and sheet name, which decide the output folder.
            string firm = "";
            string project = "";
            string biaoming = "";
            string[] strs;
            #endregion

            for (int i = 0; i < list_table.Count; i++)
            {
                #region 
                string fileName = list_fileName[i];
                // The name must have at least three backslash-separated parts. For example
                // "F\P\S\T" gives firm F, project P and sheet name "ST"; a fourth part is appended
                // to the third and any further parts are ignored.
                strs = fileName.Split('\\');
                firm = strs[0];
                project =strs[1];
                biaoming = strs[2] + (strs.Length>3 ? strs[3]:"");
                NE.CreateSheet(biaoming);
                // The footer text is split on '_' into left and right parts; with no '_', the
                // right part is empty.
                string[] fname = TableSetup.Lb_yj.Split('_');
                NE.PrintSetup(2, 2, -1, -1, PaperSize.A4_TRANSVERSE_PAPERSIZE, false,
                    fname[0], fname.Length > 1 ? fname[1]:"",
                    "&P/&N" + (TableSetup.Dysj?@"   ":""));

                // max is the last column index, so the loops below run inclusively up to it.
                int max = list_colName.Count - 1;
                int id_tonghao = 0;
                int id_jithao = 0;
                List<int> hiddenColumn = new List<int>(); //需隐藏的列数

                // Finds the positions of the T0 and GD columns and collects the D0 to D5 columns,
                // which are hidden after the rows are written. A column that is missing leaves its
                // index at 0.
                for (int ia = 0; ia <= max; ia++)
                {
                    string ss = list_colName[ia];
                    if (ss == "T0")
                        id_tonghao = ia;
                    else if (ss == "GD")
                        id_jithao = ia;
                    else if (ss == "D0" || ss == "D1" || ss == "D2" || ss == "D3" || ss == "D4" || ss == "D5")
                        hiddenColumn.Add(ia);
                }


                // The title is merged from column 0 to the GD column, so the position of GD sets
                // the title's width.
                NE.SetCellValue(0, 0, TableSetup.Lb_bt.Split('_')[0], 30, "微软雅黑");
                NE.MergedCells(0, 0, 0, id_jithao);

                // Row 1 holds two merged blocks: the unit text covers column 0 up to the column
                // before T0, and the period text covers T0 through GD.
                IRow bt = NE.SetCellValue(1, 0, "测量单位：" + firm, 30, "微软雅黑");
                NE.MergedCells(1, 1, 0, id_tonghao - 1);
                NE.SetCellValue(bt, id_tonghao, "计价期号：" + project + "   " + biaoming, "微软雅黑");
                NE.MergedCells(1, 1, id_tonghao, id_jithao);

                IRow row3 = NE.CreateRow(2, 33);

                for (int i2 = 0; i2 <= max; i2++)
                {
                    NE.SetCellValue(row3, i2, list_colHead[i2], "微软雅黑");
                }

                #endregion

                // num is the next sheet row to write. It starts after the title, unit and header
                // rows and goes up by one for each DataRow.
                int num = 3;
                #region 内
                // The DataTable needs ID, DSCP, DSUOM and Aproperty columns, plus a column for
                // every name in list_colName except ID, T0 and GD.
                DataTable dt = list_table[i];

                foreach (DataRow dr in dt.Rows)
                {
                    //创建一行 
                    IRow row = NE.CreateRow(num, 33);

                    //表头
                    string id = dr["ID"] + "";
                    string dscp = "" + dr["DSCP"] + dr["DSUOM"];

                    // Aproperty is only parsed when it actually holds a byte array; a DBNull or
                    // any other value leaves rp null.
                    RowProp rp = null;
                    if (dr["Aproperty"] is byte[])
                        rp = RowProp.Read_RowProp((byte[])dr["Aproperty"], num - 2, id.Length);

                    // A row with an empty description becomes a single merged row when its
                    // property says merge or when its ID text is longer than 200 characters. An ID
                    // that long is treated as an encoded image instead of text.
                    if (dscp.Length == 0 &&
                        ((rp != null && rp.Merge) || (id.Length > 200)))
                    {
                        #region 描述为空且需要合并单元格，代表是专业名，显示在单元格

                        //创建单元格格式
                        for (int j = 0; j <= max; j++)
                        {
                            // Every column gets a cell first, so the merged range spans real,
                            // formatted cells.
                            NE.CreateCell(row, j);
                        }
                        //添加值
                        if (id.Length > 200)  //数学基础型式
                        {
                            try
                            {
                                // An ID starting with the 11-character "dgv_Bitmap=" prefix is
                                // gzip-compressed text and is decompressed before the Base64
                                // decode. An ID without the prefix is decoded directly.
                                if (id.Substring(0, 11) == "dgv_Bitmap=")
                                    id = DataGridViewHelper.GZipDecompressString(id);
                                Bitmap bmp = DataGridViewHelper.Base64ToBitmap(id);
                                // White pixels become transparent so the cell background shows
                                // through the image.
                                bmp.MakeTransparent(Color.White);
                                // The picture is anchored from column 0 of this row to column
                                // max+1 of the next row, so it covers the whole merged row. A
                                // false result stops the export before anything is saved.
                                if (!NE.AddPieChart(bmp, 50, 2, 0, 0, 0, num, max + 1, num + 1))
                                    return;
                                // NPOI row heights are in twentieths of a point, so the pixel
                                // height is divided by 1.33 and multiplied by 20. For example, a
                                // 133-pixel bitmap gives a height of 2000.
                                row.Height = (short)(bmp.Height * 20f / 1.33);
                            }
                            catch (Exception ex)
                            {
                                // A bad image only shows a message and the row is still merged and
                                // counted. The row number shown is num-2, so the first data row is
                                // reported as row 1.
                                MessageBox.Show(biaoming + "\r\n第" + (num - 2) + "行数据转化：" + ex.Message,
                                    "error");
                            }
                        }
                        else
                        {
                            NE.SetCellValue(num, 0, id, "微软雅黑");
                        }
                        NE.MergedCells(num, num, 0, max);
                        num++;

                        #endregion
                    }
                    else
                    {
                        #region 正常数据

                        // Only the ID column gets a picture. T0 and GD get empty cells, and every
                        // other column gets its value as text with a font or number format.
                        for (int i2 = 0; i2 < list_colHead.Count; i2++)
                        {
                            //创建单元格格式
                            NE.CreateCell(row, i2);

                            //ID合并，添加图片
                            if (list_colName[i2] == "ID")
                            {
                                if (dr["Aproperty"] is byte[])
                                {
                                    int rowH = 45;
                                    // rowH enters as 45 and comes back as the bitmap height that
                                    // CreateBitmap chose, so tall diagrams or long multi-line
                                    // descriptions make the row taller.
                                    Bitmap bmp = CreateBitmap((byte[])dr["Aproperty"], "" + dr["DSCP"], ref rowH);
                                    // The diagram is anchored to exactly this one cell, from (i2,
                                    // num) to (i2+1, num+1).
                                    if (!NE.AddPieChart(bmp, 0, 0, 0, 0, i2, num, i2 + 1, num + 1))
                                        return;
                                    row.Height = (short)(rowH * 20f / 1.33);
                                }
                            }
                            else if (list_colName[i2] != "T0" && list_colName[i2] != "GD")
                            {
                                // The last argument of SetCellValue carries either the font name
                                // or a numeric format from TableSetup. Quantity gets Number_0000,
                                // the listed price and amount columns get Number_00, and all other
                                // columns use the font.
                                string s = "微软雅黑";
                                string colName = list_colName[i2];

                                //设置格式
                                if (colName == "Quantity")
                                    s = TableSetup.Number_0000;
                                else if (colName == "Pupr" || colName == "Laupr")
                                    s = TableSetup.Number_00;
                                else if (colName == "quanW" || colName == "muchW" ||
                                    colName == "Prmny" || colName == "LaumnyA" || colName == "LaumnyB")
                                    s = TableSetup.Number_00;

                                // The value is concatenated to a string, so DBNull is written as
                                // an empty string.
                                NE.SetCellValue(num, i2, "" + dr[colName], s);
                            }
                        }

                        num++;

                        #endregion
                    }
                }
                #endregion

                #region 列宽
                // Widths are given per column position. DSUOM is scaled by 36 and every other
                // column by 32.5; for example, a width of 100 becomes 3600 or 3250.
                for (int i2 = 0; i2 < list_colWidth.Count; i2++)
                {
                    if (list_colName[i2] == "DSUOM")
                        NE.mySheet.SetColumnWidth(i2, list_colWidth[i2] * 36);
                    else NE.mySheet.SetColumnWidth(i2, (int)(list_colWidth[i2] * 32.5));
                }
                #endregion

                // Columns are hidden after their widths are set, through the sheet NE has just
                // filled for this table.
                for (int i2 = 0; i2 < hiddenColumn.Count; i2++)
                    NE.mySheet.SetColumnHidden(hiddenColumn[i2], true);
            }


            #region 计量单价分析
            // An empty ExcelPath is replaced with a default under the user path and kept in
            // TableSetup for later calls.
            if (TableSetup.ExcelPath == "")
                TableSetup.ExcelPath = Publics.EssInfo.userPath + @"\Excel\";
            string fileName1 = TableSetup.ExcelPath + firm + @"\" + project;
            // arrL chooses the extra sheet. More than 8 items means a cover sheet, which reads
            // items 0 to 9 and also saves one folder deeper under the last sheet name. Otherwise
            // it is a statistics sheet, which reads items 0 to 2.
            if (arrL != null)
            {
                if (arrL.Count > 8)
                {
                    NE.CreateSheet("准备工作");
                    Cover(arrL);
                    fileName1 = fileName1 + @"\" + biaoming;
                }
                else
                {
                    NE.CreateSheet("计量统计分析");
                    StatisticalTable(arrL);
                }
            }

            // CreateDirectory does nothing if the folder already exists, so repeated exports go to
            // the same folder.
            Directory.CreateDirectory(fileName1);
            // The file is named by the current time. The colons in the format are full-width
            // characters, because ':' is not allowed in Windows file names.
            NE.Save(fileName1 + @"\" + System.DateTime.Now.ToString("MM-dd HH：mm：ss")
                + ".xls");
            // This opens the root Excel folder, not the firm/project subfolder that the file was
            // saved to.
            Process.Start(TableSetup.ExcelPath);
            #endregion
        }

        #region 将矢量图转化
        /// <summary>
        /// Draws a stored vector diagram into a 180-pixel-wide bitmap. The height is the largest of
        /// the diagram height, 20 pixels per description line, and 45. For example, a 60-pixel
        /// diagram with a four-line description gives rowH 80 and a top offset of 10, which centres
        /// the diagram vertically.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        System.Drawing.Bitmap CreateBitmap(byte[] jiantu, string xlcd, ref int rowH)
        {
            lis = List_diagram.ExRead(jiantu);

            int yheight = xlcd.Split('\n').Length * 20;
            rowH = Math.Max(lis.diaHeight > yheight ? lis.diaHeight : yheight, 45);
            Image myImage = new Bitmap(180, rowH);

            Graphics g = Graphics.FromImage(myImage);
            g.Clear(Color.White);
            int addxy = (rowH - lis.diaHeight) / 2;
            //绘制图
            lis.DiagramPaint(g, 0, addxy, true);

            // The drawing is copied into a new Bitmap and white is made transparent on the copy,
            // which is what gets placed in the sheet.
            Bitmap Temp = new Bitmap(myImage);
            Temp.MakeTransparent(Color.White);
            return Temp;
        }
        #endregion
        #endregion

        #region 计量单价分析
        /// <summary>
        /// Lays out a cover sheet from arrL. Items 0 and 1 are bitmaps, item 2 is a DataGridView,
        /// items 3 to 7 are labelled texts, item 8 is a note split on newlines, and item 9 is a
        /// second note. The grid header is on row 9 and grid rows start at row 10, leaving rows 0
        /// to 8 for the title, pictures and texts.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        void Cover(ArrayList arrL)
        {
            Bitmap zdlbmp = (Bitmap)arrL[0];
            Bitmap pie3 = (Bitmap)arrL[1];
            DataGridView dgv2 = (DataGridView)arrL[2];
            string txm = "项目名称：" + arrL[3];
            string htjg = "合同价格：" + arrL[4];
            string zcybm = "自查员编码：" + arrL[5];
            string fbrq = "分包日期：" + arrL[6];
            string gycs = "工艺措施：" + arrL[7];
            string beizhu = arrL[8] + "";
            string beizhu2 = arrL[9] + ""; ;


            IRow row1 = NE.CreateRow(9, 25); //表头行 
            for (int j = 0; j < dgv2.ColumnCount; j++)
            {
                NE.SetCellValue(row1, j, dgv2.Columns[j ].HeaderText, "微软雅黑");
                // Column widths follow the grid's on-screen widths scaled by 37, so the sheet
                // keeps the grid's proportions.
                NE.mySheet.SetColumnWidth(j, dgv2.Columns[j ].Width * 37);
            }


            for (int i = 0; i < dgv2.RowCount; i++)
            {
                //创建一行 
                IRow row = NE.CreateRow(i + 10, 25);

                for (int j = 0; j < dgv2.ColumnCount; j++)
                {
                    string sValue = dgv2[j, i].Value + "";
                    // The pattern accepts only non-negative decimals without a leading zero, such
                    // as "12.5" or "0.75". Text like "-3", "007", "1,000" or "1e5" is written with
                    // the font instead of the Number_00 format.
                    if (System.Text.RegularExpressions.Regex.IsMatch(sValue, @"(^[1-9]\d*(\.\d+)?$)|(^0(\.\d+)?$)"))
                        NE.SetCellValue(row, j, sValue, TableSetup.Number_00);
                    else NE.SetCellValue(row, j, sValue, "微软雅黑");
                }
            }

            //标题栏
            NE.SetCellValue(0, 0, txm, 30, "微软雅黑");
            // The small picture from item 1 goes into the last column of row 1. The larger one
            // from item 0 spans columns 2 up to the last column on row 3.
            NE.CreateRow(1, 60);
            NE.mySheet.SetColumnWidth(dgv2.ColumnCount - 1, 2886);
            NE.AddPieChart(pie3, 0, 0, 0, 0, dgv2.ColumnCount - 1, 1, dgv2.ColumnCount, 2);

            //饼图
            NE.CreateRow(3, 70);
            NE.mySheet.SetColumnWidth(dgv2.ColumnCount - 1, 2886);
            NE.AddPieChart(zdlbmp, 0, 0, 0, 0, 2, 3, dgv2.ColumnCount - 1, 4);

            //其他文字
            int col = dgv2.ColumnCount < 6 ? 2 : 3;
            NE.SetCellValue(5, col, htjg, 30, "微软雅黑");
            NE.SetCellValue(6, col, zcybm, 30, "微软雅黑");
            NE.SetCellValue(8, 0, fbrq, 25, "微软雅黑");
            // The process text goes one blank row below the last grid row, and the lines of item 8
            // follow it, each indented.
            NE.SetCellValue(dgv2.RowCount + 11, 0, gycs, 20, "微软雅黑");

            int lineCount = 0;
            if (beizhu != "")
            {
                string[] sList = beizhu.Split('\n');
                lineCount = sList.Length;
                for (int j = 0; j < lineCount; j++)
                {
                    NE.SetCellValue(dgv2.RowCount + 12 + j, 0, "      " + sList[j], 20, "微软雅黑");
                }
            }
            // The second note goes in the last column, 6-lineCount rows below the process text
            // when there are fewer than 6 note lines, otherwise one row below. For example, with 5
            // grid rows and 2 note lines it lands on row 20. With no note it lands on row 22.
            NE.SetCellValue(dgv2.RowCount + 11 + (lineCount < 6 ? 6 - lineCount : 1), dgv2.ColumnCount - 1, beizhu2, 20, "微软雅黑");


            NE.PrintSetup(PaperSize.A4_TRANSVERSE_PAPERSIZE, false, 0.5, 0.5, 0.5, 0.5, 0.5, 0.5);
        }

        //计量统计分析报表 +
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        void StatisticalTable(ArrayList arrL)
        {
            // Writes a statistics sheet: the title from item 1 merged across all grid columns,
            // today's short date in the last column of row 1, grid headers on row 2, grid rows
            // from row 3, and the note from item 2 directly below.
            DataGridView dgv = (DataGridView)arrL[0];
            string title = (string)arrL[1];
            string note = (string)arrL[2];
            int max = dgv.ColumnCount;

            //表头
            NE.SetCellValue(0, 0, title, 30, "微软雅黑");
            NE.MergedCells(0, 0, 0, max - 1);

            // The "d" format is the current culture's short date, so the text depends on the
            // machine's regional settings.
            NE.SetCellValue(1, max - 1, "日期：" + DateTime.Now.ToString("d"), 20, "微软雅黑");

            //表格
            IRow row1 = NE.CreateRow(2, 30); //表头行 
            for (int j = 0; j < dgv.ColumnCount; j++)
            {
                NE.SetCellValue(row1, j, dgv.Columns[j].HeaderText, "微软雅黑");
                NE.mySheet.SetColumnWidth(j, dgv.Columns[j].Width * 37);
            }

            for (int i = 0; i < dgv.RowCount; i++)
            {
                //创建一行 
                IRow row = NE.CreateRow(i + 3, 25);

                for (int j = 0; j < dgv.ColumnCount; j++)
                {
                    string sValue = dgv[j, i].Value + "";
                    if (System.Text.RegularExpressions.Regex.IsMatch(sValue, @"(^[1-9]\d*(\.\d+)?$)|(^0(\.\d+)?$)"))
                        NE.SetCellValue(row, j, sValue, TableSetup.Number_00);
                    else NE.SetCellValue(row, j, sValue, "微软雅黑");
                }
            }

            NE.SetCellValue(dgv.RowCount + 3, 0, note, 20, "微软雅黑");
            NE.PrintSetup(PaperSize.A4_TRANSVERSE_PAPERSIZE, true, 0.5, 0.5, 0.5, 0.5, 0.5, 0.5);
        }
        #endregion

        #region DataGridView导出Excel
        /// <summary>
        /// Exports one DataGridView as a single sheet. fileName must contain a backslash, because
        /// the folder to open is everything before the last one; without it Substring gets length
        /// -1 and throws after the file is already saved.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DataGridViewToExcel(string fileName, DataGridView dgv, string biaoti, string beizhu, string biaoming, string ziti, bool landscape)
        {
            NE.CreateBook(); //创建Excel对象               
            //新建表格
            NE.SetFileBase(NE.myBook);
            NE.CreateSheet(biaoming);
            // This overload takes the page orientation from landscape and leaves the header texts
            // empty. The footer shows the page number out of the page count.
            NE.PrintSetup(2, 2, -1, -1, PaperSize.A4_TRANSVERSE_PAPERSIZE, landscape, "", "",
                "&P/&N" + (TableSetup.Dysj ? "   " : ""));
            NE.DataGridViewToExcel(dgv, biaoti, beizhu, ziti);

            //保存
            NE.Save(fileName);

            //打开文件夹
            Process.Start(fileName.Substring(0, fileName.LastIndexOf('\\')));
        }

        /// <summary>
        /// Exports several grids, one sheet each, into one workbook. All arrays are read by the
        /// same index up to dgv.Length, so each must be at least that long. Each sheet uses the
        /// margin overload of PrintSetup, so these sheets get no page-number footer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void sDataGridViewToExcel(string fileName, DataGridView[] dgv, string[] biaoti, string[] beizhu,
            string[] biaoming, string[] ziti, bool[] landscape)
        {
            NE.CreateBook(); //创建Excel对象     

            //新建表格
            NE.SetFileBase(NE.myBook);
            for (int i = 0; i < dgv.Length; i++)
            {
                NE.CreateSheet(biaoming[i]);
                NE.PrintSetup(PaperSize.A4_TRANSVERSE_PAPERSIZE, landscape[i], 0.5, 0.5, 0.5, 0.5, 0.5, 0.5);
                NE.DataGridViewToExcel(dgv[i], biaoti[i], beizhu[i], ziti[i]);
            }

            //保存
            NE.Save(fileName);

            //打开文件夹
            Process.Start(fileName.Substring(0, fileName.LastIndexOf('\\')));
        }
        #endregion

        #region DataTable导出Excel

        /// <summary>
        /// Same as the single-table export, repeated per DataTable into one workbook. Every list is
        /// indexed up to dt.Count, so a shorter list throws partway through, before Save is
        /// reached.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void sDataTableToExcel(string fileName, List<DataTable> dt, List<string[]> H_text, List<int[]> coiWidth,
            List<int> rowHeight, List<string> biaoti, List<string> beizhu, List<string> biaoming, List<string> ziti,
            List<bool> landscape)
        {
            NE.CreateBook(); //创建Excel对象   
            NE.SetFileBase(NE.myBook);
            for (int i = 0; i < dt.Count; i++)
            {
                NE.CreateSheet(biaoming[i]);
                NE.PrintSetup(2, 2, -1, -1, PaperSize.A4_TRANSVERSE_PAPERSIZE, landscape[i], "", "",
                    "&P/&N" + (TableSetup.Dysj ? "   " : ""));
                NE.DataTableToExcel(dt[i], H_text[i], coiWidth[i], rowHeight[i], biaoti[i], beizhu[i], ziti[i]);
            }

            //保存
            NE.Save(fileName);

            //打开文件夹
            Process.Start(fileName.Substring(0, fileName.LastIndexOf('\\')));
        }

        //将DataTable导出到Excel
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DataTableToExcel(string fileName, DataTable dt, string[] H_text, int[] coiWidth, int rowHeight, string biaoti, string beizhu, string biaoming, string ziti, bool landscape)
        {
            // Writes one DataTable as one sheet with the given header texts, column widths and row
            // height. It saves, then opens the folder that holds fileName.
            NE.CreateBook(); //创建Excel对象               
            //新建表格
            NE.SetFileBase(NE.myBook);
            NE.CreateSheet(biaoming);
            NE.PrintSetup(2, 2, -1, -1, PaperSize.A4_TRANSVERSE_PAPERSIZE, landscape, "", "",
                "&P/&N" + (TableSetup.Dysj ? "   " : ""));
            NE.DataTableToExcel(dt, H_text, coiWidth, rowHeight, biaoti, beizhu, ziti);

            //保存
            NE.Save(fileName);

            //打开文件夹
            Process.Start(fileName.Substring(0, fileName.LastIndexOf('\\')));
        }

        #endregion

        #region 读取Excel
        //打开Excel
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static bool OpenExcel()
        {
            // Asks the user for a file and loads it into the shared myWorkbook. It returns false
            // when no file is chosen or the file cannot be opened; an IOException gets a message
            // asking to close the file first.
            string filePath = @"" + DataGridViewHelper.Open("", "Excel数据工单(*.xls; *.xlsx)|*.xls; *.xlsx|所有文件(*.*)|*.*",
                "请选择Excel数据工单");
            if (filePath == "") return false;

            try
            {
                string fileExt = Path.GetExtension(filePath).ToLower();
                if (fileExt == ".xlsx")
                {
                    // .xlsx is read from a stream, so its pictures are in memory: NPOI 2.4.1 cannot read
                    // a picture's bytes from a package opened by path. Any other extension is read as .xls.
                    myWorkbook = new XSSFWorkbook(File.OpenRead(filePath));
                }
                else
                {
                    // Any extension other than .xlsx, including files picked under the all-files
                    // filter, is opened as the binary .xls format.
                    myWorkbook = new HSSFWorkbook(File.OpenRead(filePath));
                }
            }
            catch (Exception ex)
            {
                if (ex is IOException)
                    MessageBox.Show("文件可能已被占用（请到任务栏查看），请先关闭解决此问题后再重试。", "提示信息");
                else MessageBox.Show(ex.Message, "提示信息");
                return false;
            }
            return true;
        }

        //转化为计量工单
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static bool GetTableFromExcel(string savePath)
        {
            // Converts each qualifying sheet of a chosen workbook into a .5e table file. The
            // header is on sheet row 2 and data starts on row 3. savePath is split on '》' and must
            // have at least two pieces. Returns true when at least one sheet was saved.
            if (!OpenExcel()) return false;

            int sheetCount = myWorkbook.NumberOfSheets;
            int successCount = 0;

            for (int i = 0; i < sheetCount; i++)
            {
                //选择需要打开的sheet
                ISheet sheet = myWorkbook.GetSheetAt(i);
                IRow headerRow = sheet.GetRow(2);
                if (headerRow == null) continue;

                int max = headerRow.LastCellNum;  //最大列数
                int maxRow = sheet.LastRowNum; //获得内容总行数
                // Sheets with fewer than 11 header cells, fewer than five rows, or one specific
                // excluded name are skipped.
                if (max < 11 || maxRow < 4 || sheet.SheetName == "日月指数")
                {
                    continue;
                }

                //查找uid
                E_Table et = new E_Table();
                Hashtable ht = new Hashtable();
                string strMessage = "";
                for (int j = 0; j < max; j++)
                {
                    // The first header cell whose text contains "uid:" holds the link information;
                    // a sheet without one is skipped.
                    if (("" + headerRow.GetCell(j)).Contains("uid:"))
                    {
                        strMessage = headerRow.GetCell(j).StringCellValue;
                        break;
                    }
                }
                if (strMessage == "") continue;
                DataTable dt = E_Table.CreateDataTable();  //创建DataTable
                
                // head and colName pair up by position: head gives the text to look for in the
                // Excel header, and j is also the DataTable column written.
                string[] head = { "Hpic", "ID", "DSCP", "DSUOM", "Quantity", "Pupr", "quanW", "Prmny",
                    "Laupr", "LaumnyA", "LaumnyB", "GD", "T0"}; //表头名称
                string[] colName = { "Apic", "DID", "DISPLNAME", "STD", "MEASQTY", "SteelPrice", "clGCLJSL",
                    "PricewithtaxB", "InstallPrice", "InstalltaxPb", "InstalltaxQb", "GD", "COMMENTS"}; //对应表头
                int[] columnIndex = new int[head.Length]; //Excel对应的表头列 

                // The last two headers, GD and T0, are never looked up. A header that is not found
                // leaves its index at 0, so that field is read from column 0. Matching is by
                // substring, and the first containing cell wins.
                for (int j = 0; j < head.Length - 2; j++)
                {
                    for (int i1 = 0; i1 < max; i1++)
                    {
                        if (("" + headerRow.GetCell(i1)).Contains(head[j]))
                        {
                            columnIndex[j] = i1; //第j个表头对应的列数
                            break;
                        }
                    }
                }

                for (int i2 = 3; i2 <= maxRow; i2++)
                {
                    IRow row = sheet.GetRow(i2);
                    DataRow newRow = dt.NewRow(); //表格新的一行
                    // A missing sheet row still adds an empty DataRow, so DataTable row k always
                    // matches sheet row k+3.
                    if (row != null) //如果行为空，则添加空行
                    {
                        // Only the first 11 fields are copied. Field 1 is stored only when it
                        // contains diagram JSON, converted through List_diagram; any other text in
                        // it is dropped.
                        for (int j = 0; j < (colName.Length - 2); j++)
                        {
                            if ("" + row.GetCell(columnIndex[j]) != "")
                            {
                                string value = "" + row.GetCell(columnIndex[j]);
                                if (j == 1)
                                {
                                    #region 矢量图转化

                                    if (value.Contains("{\"Pen\":"))
                                    {
                                        try
                                        {
                                            List_diagram lis = List_diagram.ExceltoJiantu(value);
                                            newRow[j] = List_diagram.ExWrite(lis);
                                        }
                                        catch (Exception ex)
                                        {
                                            // Rows are reported as i2-2, so sheet row 3 is shown
                                            // as row 1. A failed conversion leaves the field empty
                                            // and the row is still added.
                                            MessageBox.Show("第" + (i2 - 2) + "行矢量图转化：" + ex.Message, "提示");
                                        }
                                    }
                                    #endregion
                                }
                                else
                                {
                                    newRow[j] = value;
                                }
                            }
                        }
                    }
                    dt.Rows.Add(newRow);
                }
                #region 插入表关联信息
                //判断是否有专业符号
                bool isAddContent = false;
                int columnNum = dt.Columns.Count - 1;
                for (int j = 0; j < dt.Rows.Count; j++)
                {
                    // A row whose field 4 is empty is treated in one of two ways. If field 0 has
                    // text, that text moves to the last column, a merge property of class 2 goes
                    // into the column before it, and field 0 is cleared. If field 0 is empty too,
                    // the row is a placeholder for a picture.
                    if ("" + dt.Rows[j][4] == "")//描述为空
                    {
                        if ("" + dt.Rows[j][0] != "")//序号有数值->专业符号
                        {
                            dt.Rows[j][columnNum] = dt.Rows[j][0]; //专业符号
                            RowProp rp = new RowProp { Merge = true, Classify = 2 };
                            dt.Rows[j][columnNum - 1] = RowProp.Write_RowProp(rp, "");
                            dt.Rows[j][0] = null;
                        }
                        else     //插入文本框、图片  ID、Quantity、T0为空
                        {
                            isAddContent = true;
                        }
                    }
                }
                #region 插入文本框、图片
                // Pictures are looked up only when a placeholder row exists, and only pictures
                // anchored in column 0 are used.
                if (isAddContent)
                {
                    List<PicturesInfo> infos = new List<PicturesInfo>();
                    if (sheet is HSSFSheet)  //xls格式处理工作表
                        infos = GetAllPictureInfos((HSSFSheet)sheet, 0);
                    else if (sheet is XSSFSheet) //xlsx格式处理工作表
                        infos = GetAllPictureInfos((XSSFSheet)sheet, 0);
                    else throw new Exception("Excel文件格式错误，只支持xls,xlsx格式文件，请另存！");

                    //描述对应图片
                    for (int j = 0; j < infos.Count; j++)
                    {
                        // Sheet rows start data at row 3, so a picture anchored at sheet row 7
                        // fills DataTable row 4. A picture above row 3 gives a negative index.
                        int k = infos[j].MinRow - 3;
                        Bitmap bmp = byteArrayToImage(infos[j].PictureData);
                        // The picture is stored as Base64 text with a merge property of class 3,
                        // the same form the export reads back from long ID text.
                        dt.Rows[k][columnNum] = DataGridViewHelper.BitmapToBase64(bmp);
                        RowProp rp = new RowProp { Merge = true, Classify = 3 };
                        dt.Rows[k][columnNum - 1] = RowProp.Write_RowProp(rp, "");
                    }
                }
                #endregion
                // The uid text is split on '&' and the first piece is skipped. Each later piece
                // splits on ':' into key and value, so "x&uid:12&bianhao:7" gives uid 12 and
                // bianhao 7. Text after a second ':' is lost, and a repeated key makes
                // Hashtable.Add throw.
                string[] strMeg = strMessage.Split('&');
                for (int j = 1; j < strMeg.Length; j++)
                {
                    string[] a = strMeg[j].Split(':');
                    if (a.Length > 1)
                        ht.Add(a[0], a[1]);
                }
                #endregion
                // The sheet name becomes part of the file path, so a name with a separator
                // character skips the sheet.
                if (!IsFileNamePart(sheet.SheetName)) continue;
                string[] f = savePath.Split('》');
                et.Uid = ht["uid"] + "";
                // With savePath "A》B》C》", the split gives four pieces and the name is
                // "A》B》C》Sheet". With "A》B" it is "A》B》Sheet"; a third piece is kept only when
                // there are more than three pieces.
                et.Biaoming = f[0] + "》" + f[1] + (f.Length > 3 ? "》" + f[2] : "") + "》" + sheet.SheetName;
                et.Bianhao = ht["bianhao"] + "";
                et.Xiangtong = ht["xiangtong"] + "";
                et.V = EssInfo.versionGD;
                et.Table = dt;
                E_Table.Save_E_Table(Publics.EssInfo.gjbPath + et.Biaoming + ".5e", null,
                    et, "");
                successCount++;
            }
            if (successCount > 0)//保存成功
            {
                MessageBox.Show("成功转化 " + successCount + " 个数据工单", "成功");
                return true;
            }
            else
            {
                MessageBox.Show("转化工单失败：\r\n1、无法打开Excel文件 \r\n2、表格格式错误", "提示");
                return false;
            }
        }

        //文件名片段中不得含有路径分隔符
        private static bool IsFileNamePart(string name)
        {
            // True only when the name has no directory, alternate directory or volume separator
            // character, so it cannot reach outside the target folder when concatenated into a
            // path.
            return name.IndexOfAny(new[] { Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar, Path.VolumeSeparatorChar }) < 0;
        }

        //图片转化  +
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static Bitmap byteArrayToImage(byte[] Bytes)
        {
            // The stream is left open because the returned Bitmap reads from it.
            MemoryStream ms = new MemoryStream(Bytes);
            return (Bitmap)Image.FromStream(ms, true);
        }

        //获得xls格式工作表中的所有图片信息   +
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static List<PicturesInfo> GetAllPictureInfos(HSSFSheet sheet, int col)
        {
            // Collects the pictures of an .xls sheet whose anchor starts in column col. A sheet
            // with no drawing returns an empty list. A picture that fails to read only shows a
            // message and is skipped.
            List<PicturesInfo> infos = new List<PicturesInfo>();
            HSSFShapeContainer cont = sheet.DrawingPatriarch as HSSFShapeContainer;
            if (null != cont)
            {
                IList<HSSFShape> list = cont.Children;
                foreach (HSSFShape sp in list)
                {
                    if (sp is HSSFPicture)
                    {
                        try
                        {
                            HSSFPicture picture = (HSSFPicture)sp;
                            HSSFClientAnchor anchor = (HSSFClientAnchor)picture.Anchor;
                            // The anchor's first row is kept so the caller can match the picture
                            // to a data row.
                            if (anchor.Col1 == col)
                                infos.Add(new PicturesInfo(anchor.Row1, anchor.Col1, picture.PictureData.Data));
                        }
                        catch (Exception e)
                        {
                            MessageBox.Show(e.Message);
                        }
                    }
                }
            }
            return infos;
        }
        //获得xlsx格式工作表中的所有图片信息     +
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static List<PicturesInfo> GetAllPictureInfos(XSSFSheet sheet, int col)
        {
            // Same as the .xls version, but .xlsx keeps its drawings as related document parts, so
            // every related drawing part of the sheet is searched for pictures.
            List<PicturesInfo> infos = new List<PicturesInfo>();

            List<POIXMLDocumentPart> relations = ((POIXMLDocumentPart)sheet).GetRelations();
            foreach (POIXMLDocumentPart dr in relations)
            {
                if (dr is XSSFDrawing)
                {
                    XSSFDrawing drawing = (XSSFDrawing)dr;
                    List<XSSFShape> shapes = drawing.GetShapes();
                    foreach (XSSFShape sp in shapes)
                    {
                        if (sp is XSSFPicture)
                        {
                            try
                            {
                                XSSFPicture picture = (XSSFPicture)sp;
                                if (picture.ClientAnchor.Col1 == col)
                                    infos.Add(new PicturesInfo(picture.ClientAnchor.Row1, picture.ClientAnchor.Col1, picture.PictureData.Data));
                            }
                            catch (Exception e)
                            {
                                MessageBox.Show(e.Message);
                            }
                        }
                    }
                }
            }
            return infos;
        }
        
        //获取单元格类型    +
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        static string GetCellValue(ICell cell)
        {
            // Returns a cell's content as text by type; a null or blank cell gives an empty
            // string.
            if (cell == null)
                return string.Empty;
            switch (cell.CellType)
            {
                case CellType.Blank:
                    return string.Empty;
                case CellType.Boolean:
                    return cell.BooleanCellValue.ToString();
                case CellType.Error:
                    return cell.ErrorCellValue.ToString();
                case CellType.Numeric:
                    return cell.ToString(); //这句数值会变，11008699.97 变为 11008699.970000001，解决：保存为csv可为原有的数据，不会变
                case CellType.Unknown:
                default:
                    return cell.ToString();
                case CellType.String:
                    return cell.StringCellValue;
                case CellType.Formula:
                    try
                    {
                        // EvaluateInCell replaces the formula in the cell with its result, so the
                        // workbook itself changes. If evaluation fails, the cached numeric value
                        // is returned instead.
                        HSSFFormulaEvaluator e = new HSSFFormulaEvaluator(cell.Sheet.Workbook);
                        e.EvaluateInCell(cell);
                        return cell.ToString();
                    }
                    catch
                    {
                        return cell.NumericCellValue.ToString();
                    }
            }
        }
        #region 公路列表表格 +

        /// <summary>
        /// Converts sheets in a second layout: the header is on row 5 and data starts on row 6.
        /// Each qualifying sheet is saved as savePath plus a prefix plus a name read from row 4,
        /// column 22.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static bool GetGfyExcel(string savePath)
        {
            if (!OpenExcel()) return false;

            int sheetCount = myWorkbook.NumberOfSheets;
            int successCount = 0;

            for (int i = 0; i < sheetCount; i++)
            {
                //选择需要打开的sheet
                ISheet sheet = myWorkbook.GetSheetAt(i);
                IRow headerRow = sheet.GetRow(5);
                if (headerRow == null) continue;

                int max = headerRow.LastCellNum;  //最大列数
                int maxRow = sheet.LastRowNum; //获得内容总行数
                // Sheets with fewer than 27 header cells or fewer than eleven rows do not match
                // this layout and are skipped.
                if (max < 27 || maxRow < 10)
                { continue; }  //没有像上公路列表的表格

                E_Table et = new E_Table();
                DataTable dt = E_Table.CreateDataTable();  //创建DataTable

                string[] head = { "SBH", "GCMC", "JLDW", "GCLXSL", "DJ", "GCLXHJ", "GDLXSL", "GDLXHJ", "YFGF",
                    "ZZJFSL", "ZZJFHJ", "QTHJ", "BHSHJ" };  //表头名称

                string[] colName = { "Apic", "DID", "DISPLNAME", "STD", "MEASQTY", "SteelPrice", "clGCLJSL",
                    "PricewithtaxB", "InstallPrice", "InstalltaxPb", "InstalltaxQb", "GD", "COMMENTS"}; //对应表头
                int[] columnIndex = new int[head.Length]; //Excel对应的表头列  

                for (int j = 0; j < head.Length - 2; j++)
                {
                    for (int i1 = 0; i1 < max; i1++)
                    {
                        // Blank header cells are skipped. A non-blank cell is read as a string, so
                        // the header cells are expected to hold text.
                        if ("" + headerRow.GetCell(i1) != "")
                        {
                            if (headerRow.GetCell(i1).StringCellValue.Contains(head[j]))
                            {
                                columnIndex[j] = i1; //第j个表头对应的列数
                                break;
                            }
                        }
                    }
                }
                //结构化
                if (columnIndex[1] == 0) continue;
                for (int i2 = 6; i2 <= maxRow; i2++)
                {
                    IRow row = sheet.GetRow(i2);
                    if (row == null) continue; //行为空则跳过
                    // Unlike the first layout, missing rows and rows with an empty column 25 are
                    // skipped rather than added empty, so DataTable rows do not line up with sheet
                    // rows.
                    if ("" + row.GetCell(25) == "") continue;
                    DataRow newRow = dt.NewRow(); //表格新的一行

                    for (int j = 0; j < colName.Length - 2; j++)
                    {
                        if ("" + row.GetCell(columnIndex[j]) != "")
                        {
                            string value = "" + row.GetCell(columnIndex[j]);
                            if (j == 1)
                            {
                                #region 矢量图转化

                                if (value.Contains("{\"Pen\":"))
                                {
                                    try
                                    {
                                        List_diagram lis = List_diagram.ExceltoJiantu(value);
                                        newRow[j] = List_diagram.ExWrite(lis);
                                    }
                                    catch (Exception ex)
                                    {
                                        // Rows are reported as i2-8, an offset different from the
                                        // first layout's.
                                        MessageBox.Show("第" + (i2 - 8) + "行矢量图转化：" + ex.Message, "提示");
                                    }
                                }
                                #endregion
                            }
                            else
                            {
                                newRow[j] = value;
                            }
                        }
                    }
                    dt.Rows.Add(newRow);
                }

                //保存信息
                IRow row4 = sheet.GetRow(4);
                // The cell at row 4, column 22 must exist and hold text. Its text, with a prefix
                // removed, names the output file and is checked for separator characters first.
                string str = row4.GetCell(22).StringCellValue;
                str = str.Replace("附录：", "");
                if (!IsFileNamePart(str)) continue;

                et.Biaoming = "Sheet1";
                et.Table = dt;
                et.V = EssInfo.versionGD;
                // Every sheet of this layout is given the same Biaoming, and the file name comes
                // only from the row-4 text, so two sheets with the same text write to the same
                // file.
                E_Table.Save_E_Table(savePath + @"附录" + str + ".5e", null,
                    et, "");
                successCount++;
            }
            if (successCount > 0)//保存成功
            {
                MessageBox.Show("成功转化 " + successCount + " 个数据工单", "成功");
                return true;
            }
            else
            {
                MessageBox.Show("转化失败：可能原因为表格格式改变", "提示");
                return false;
            }
        }

        #endregion
        //验证并转化
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void ReadExcel()
        {
            string filePath = @"" + DataGridViewHelper.Open("", "Excel数据工单(*.xls; *.xlsx)|*.xls; *.xlsx|所有文件(*.*)|*.*",
                "请选择Excel数据工单");
            if (filePath == "") return;
        }
        #endregion
    }
}
