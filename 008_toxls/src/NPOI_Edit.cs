/*
 * Builds an Excel 97-2003 (.xls) workbook with NPOI and writes it to a file. CreateBook makes the
 * workbook and a fixed set of cell styles, CreateSheet makes the sheet that every other call
 * writes into, and Save writes the result. The cell writers create rows and cells, store a number
 * or text, and pick one of the prebuilt styles by its name string through SetCellStyle.
 * DataGridViewToExcel and DataTableToExcel lay out a whole report: a merged title on row 0, a date
 * on row 1, headers on row 2, data from row 3 and a remark line after the last data row.
 * CreateBook must run first and CreateSheet second, because the other methods use myBook, mySheet
 * and the style fields without checks.
 */
using System;
using System.IO;
using System.Data;
using System.Windows.Forms;
using System.Drawing;

using NPOI.HPSF;
using NPOI.HSSF.Util;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.HSSF.UserModel;
using System.Text.RegularExpressions;

using HorizontalAlignment = NPOI.SS.UserModel.HorizontalAlignment;
using BorderStyle = NPOI.SS.UserModel.BorderStyle;

namespace toxls
{
    /// <summary>
    /// Holds one workbook and one current sheet; each CreateSheet call replaces mySheet, so later
    /// writes go to the most recently created sheet.
    /// </summary>
    public class NPOI_Edit
    {
        #region 属性
        /// <summary>
        /// Null until CreateBook runs; CreateSheet, SetCellTyle, AddPieChart and Save all read it.
        /// </summary>
        public HSSFWorkbook myBook;         //NPOI的工作簿
        /// <summary>
        /// The sheet that every row, cell, merge, print and picture call acts on; only CreateSheet
        /// sets it.
        /// </summary>
        public ISheet mySheet;              //NPOI的表 
        /// <summary>
        /// The cell-writing methods declare local variables with the same name, so they leave this
        /// field unset.
        /// </summary>
        public ICell myCell;                //NPOI的单元格

        #region NPOI样式变量
        /// <summary>
        /// Built once in CreateBook and shared by every cell that SetCellStyle gives the matching
        /// name; until then they are null.
        /// </summary>
        private ICellStyle 标题14;
        private ICellStyle 标题20;
        private ICellStyle 普通10;
        private ICellStyle 普通12;
        private ICellStyle 普通14;
        private ICellStyle 钢筋符号;
        private ICellStyle 数字;
        private ICellStyle 无边框_左;
        private ICellStyle 无边框_右;
        private ICellStyle 无边框_左_14;
        private ICellStyle 有边框_无文字;
        #endregion
        #endregion

        #region 方法
        #region 构造函数
        /// <summary>
        /// Sets nothing up; CreateBook must be called before any other method.
        /// </summary>
        public NPOI_Edit()
        {

        }
        #endregion

        #region 建立工作簿 --执行函数
        /// <summary>
        /// 建立工作簿 Sheet;
        /// </summary>
        public void CreateBook()      //执行函数
        {
            //建立工作簿myBook Sheet;
            myBook = new HSSFWorkbook();

            //设定样式
            标题14 = SetCellTyle("宋体", 14, true, NPOI.SS.UserModel.HorizontalAlignment.Center, NPOI.SS.UserModel.VerticalAlignment.Center, true, BorderStyle.None);
            标题20 = SetCellTyle("宋体", 20, true, NPOI.SS.UserModel.HorizontalAlignment.Center, NPOI.SS.UserModel.VerticalAlignment.Center, true, BorderStyle.None);
            // The bordered Times New Roman styles differ only in size; 数字 has the same settings as
            // 普通12 but is a separate style object.
            普通10 = SetCellTyle("Times New Roman", 10, false, NPOI.SS.UserModel.HorizontalAlignment.Center, NPOI.SS.UserModel.VerticalAlignment.Center, true, BorderStyle.Thin);
            普通12 = SetCellTyle("Times New Roman", 12, false, NPOI.SS.UserModel.HorizontalAlignment.Center, NPOI.SS.UserModel.VerticalAlignment.Center, true, BorderStyle.Thin);
            普通14 = SetCellTyle("Times New Roman", 14, false, NPOI.SS.UserModel.HorizontalAlignment.Center, NPOI.SS.UserModel.VerticalAlignment.Center, true, BorderStyle.Thin);
            钢筋符号 = SetCellTyle("gjfh", 12, false, NPOI.SS.UserModel.HorizontalAlignment.Center, NPOI.SS.UserModel.VerticalAlignment.Center, true, BorderStyle.Thin);
            数字 = SetCellTyle("Times New Roman", 12, false, NPOI.SS.UserModel.HorizontalAlignment.Center, NPOI.SS.UserModel.VerticalAlignment.Center, true, BorderStyle.Thin);

            // The borderless styles turn wrapping off, so long text can run into empty
            // neighbouring cells instead of growing the row.
            无边框_左 = SetCellTyle("Times New Roman", 12, false, HorizontalAlignment.Left, NPOI.SS.UserModel.VerticalAlignment.Center, false, BorderStyle.None);
            无边框_右 = SetCellTyle("Times New Roman", 12, false, HorizontalAlignment.Right, NPOI.SS.UserModel.VerticalAlignment.Center, false, BorderStyle.None);
            无边框_左_14 = SetCellTyle("Times New Roman", 14, false, HorizontalAlignment.Left, NPOI.SS.UserModel.VerticalAlignment.Center, false, BorderStyle.None);

            // An empty font name makes SetCellTyle skip the font, alignment and wrapping, so this
            // style carries only thin borders.
            有边框_无文字 = SetCellTyle("", 12, false, NPOI.SS.UserModel.HorizontalAlignment.Center, NPOI.SS.UserModel.VerticalAlignment.Center, true, BorderStyle.Thin);
        }
        #endregion

        #region 创建 表 Sheet --执行函数
        /// <summary>
        /// 创建 表 Sheet;  
        /// </summary>
        /// <param name="sheetName">表名</param>
        public void CreateSheet(string sheetName)    //执行函数
        {
            // NPOI throws if the workbook already holds a sheet with this name.
            mySheet = myBook.CreateSheet(sheetName);    //在工作簿中建立自己的Sheet
        }
        #endregion

        #region 创建 行 IRow --返回行函数
        /// <summary>
        /// 创建 行 IRow
        /// </summary>
        /// <param name="row">行数</param>
        /// <param name="rowHeight">行高</param>
        /// <returns></returns>
        public IRow CreateRow(int row, int rowHeight)   // 返回函数
        {
            IRow myRow = mySheet.CreateRow(row);
            // Row height is stored in twips (1/20 of a point), so rowHeight is taken as points: 30
            // becomes 600. Values above 1638 overflow the short cast.
            myRow.Height = (short)(rowHeight * 20);     //明确给出行高,或自动设定行高Sheet.DefaultRowHeight
            return myRow;
        }
        #endregion

        #region 设置 行 单元格值 IRow  --返回行函数
        /// <summary>
        /// 设置 行 单元格值 
        /// </summary>
        /// <param name="row">第几行</param>
        /// <param name="column">第几列</param>
        /// <param name="value">值</param>
        /// <param name="rowHeight">行高</param>
        /// <param name="sty">标题20,标题14,标题12,标题10,表头12,数字,文字</param>
        /// <returns></returns>
        public IRow SetCellValue(int row, int column, string value, int rowHeight, string sty)  //返回行函数
        {
            // CreateRow makes a fresh row at this index and replaces any row already there, so
            // repeated calls with the same row keep only the last cell written.
            IRow myRow = mySheet.CreateRow(row);     //如果是在同一行设置多个值用这句话：myRow = mySheet.GetRow(row);,如果设置的是非连续列就不能同一行了

            myRow.Height = (short)(rowHeight * 20);  //设置整体行高

            ICell myCell = myRow.CreateCell(column);
            // Only the style name 数字 stores a number. double.Parse throws FormatException on
            // non-numeric text, so callers must check first, as the export methods do with their
            // regex.
            if (sty == "数字")
                myCell.SetCellValue(double.Parse(value));
            else
                myCell.SetCellValue(value);

            SetCellStyle(myCell, sty);
            return myRow;
        }
        /// <summary>
        /// 设置 行 单元格值 (数字类型)--无返回
        /// </summary>
        /// <param name="myRow">行</param>
        /// <param name="column">第几列</param>
        /// <param name="value">值</param>
        /// <param name="sty">标题20,标题14,标题12,标题10,表头12,数字,文字</param>
        public void SetCellValue(IRow myRow, int column, string value, string sty)  //返回行函数
        {
            // CreateCell at a column that already has a cell replaces that cell with a new one.
            ICell myCell = myRow.CreateCell(column);

            // An empty value leaves the cell blank, and an empty style name keeps the default
            // style, so the call can simply create a cell.
            if (value != "")
                if (sty == "数字")
                    myCell.SetCellValue(double.Parse(value));
                else
                    myCell.SetCellValue(value);

            if (sty != "")
                SetCellStyle(myCell, sty);
        }
        /// <summary>
        /// 设置 行 单元格值 (数字类型)--无返回
        /// </summary>
        /// <param name="row">第几行</param>
        /// <param name="column">第几列</param>
        /// <param name="value">值</param>
        /// <param name="sty">标题20,标题14,标题12,标题10,表头12,数字,文字</param>
        public void SetCellValue(int row, int column, string value, string sty)  //返回行函数
        {
            // Writes into an existing cell. If the row or cell was never created, GetRow or
            // GetCell returns null and this line throws NullReferenceException.
            ICell myCell = mySheet.GetRow(row).GetCell(column);

            if (value != "")
                if (sty == "数字")  //判断是否是数字类型
                    myCell.SetCellValue(double.Parse(value));   //如果是数字类型就这样写
                else
                    myCell.SetCellValue(value);

            if (sty != "")
                SetCellStyle(myCell, sty);
        }
        /// <summary>
        /// 创建 行 单元格 形状效果(列) --无返回
        /// </summary>
        /// <param name="myRow">行</param>
        /// <param name="column">第几列</param>
        public void CreateCell(IRow myRow, int column)  //返回行函数
        {
            // Makes an empty cell with thin borders, so grid lines show where no value is written.
            ICell myCell = myRow.CreateCell(column);

            SetCellStyle(myCell, "有边框_无文字");
        }
        #endregion

        #region 设置单元格样式 --无返回
        /// <summary>
        /// 设置单元格样式
        /// </summary>
        /// <param name="cell">表中单元格</param>
        /// <param name="sty">单元格样式名</param>
        private void SetCellStyle(ICell cell, string sty)
        {
            // The name must match exactly. Any other name, such as 标题12 or 表头12, leaves the cell's
            // current style untouched without error.
            if (sty == "普通10")
                cell.CellStyle = 普通10;
            else if (sty == "普通12")
                cell.CellStyle = 普通12;
            else if (sty == "普通14")
                cell.CellStyle = 普通14;
            else if (sty == "钢筋符号")
                cell.CellStyle = 钢筋符号;
            else if (sty == "有边框_无文字")
                cell.CellStyle = 有边框_无文字;
            else if (sty == "无边框_左")
                cell.CellStyle = 无边框_左;
            else if (sty == "无边框_左_14")
                cell.CellStyle = 无边框_左_14;   
            else if (sty == "无边框_右")
                cell.CellStyle = 无边框_右;
            else if (sty == "数字")
                cell.CellStyle = 数字;
            else if (sty == "标题14")
                cell.CellStyle = 标题14;
            else if (sty == "标题20")
                cell.CellStyle = 标题20;
        }
        #endregion

        #region 合并单元格 --无返回
        /// <summary>
        /// 合并单元格 
        /// </summary>
        /// <param name="sRow">起始行</param>
        /// <param name="eRow">终止行</param>
        /// <param name="sCol">起始列</param>
        /// <param name="eCol">终止列</param>
        public void MergedCells(int sRow, int eRow, int sCol, int eCol) //无返回
        {
            // Indices are zero-based and inclusive: (0, 0, 0, 4) joins A1:E1. Only the top-left
            // cell's value shows.
            mySheet.AddMergedRegion(new CellRangeAddress(sRow, eRow, sCol, eCol));
        }
        #endregion

        #region 添加简图(图片)形状图片 --异步后要清空proImg缓存
        /// <summary>
        /// 添加简图(图片)形状图片
        /// </summary>
        /// <param name="image">图片-proImg</param>
        /// <param name="dx1">起始单元格（左上角）X坐标相对单元格的偏移量</param>
        /// <param name="dy1">起始单元格（左上角）Y坐标相对单元格的偏移量</param>
        /// <param name="dx2">结束单元格（右下角）X坐标相对单元格的偏移量</param>
        /// <param name="dy2">结束单元格（右下角）Y坐标相对单元格的偏移量</param>
        /// <param name="col1">起始单元格colIndex</param>
        /// <param name="row1">起始单元格rowIndex</param>
        /// <param name="col2">结束单元格colIndex</param>
        /// <param name="row2">结束单元格rowIndex</param>
        /// <returns></returns>
        public bool AddPieChart(Image image, int dx1, int dy1, int dx2, int dy2, int col1, int row1, int col2, int row2)
        {
            // Any failure while encoding or placing the picture is shown in a message box and
            // reported as false instead of being thrown.
            try
            {
                //读取图片返回图片索引
                int pictureIdx = 0;
                byte[] bytes;
                using (MemoryStream ms = new MemoryStream())
                {
                    // The image is re-encoded as PNG whatever its source format, so it matches the
                    // PictureType.PNG used below.
                    image.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                    bytes = new byte[ms.Length];
                    // Saving leaves the stream position at the end, so the stream is rewound
                    // before the bytes are read back.
                    ms.Seek(0, SeekOrigin.Begin);
                    ms.Read(bytes, 0, bytes.Length);
                    // AddPicture stores the bytes in the workbook and returns the index that
                    // CreatePicture uses to refer to them.
                    pictureIdx = myBook.AddPicture(bytes, PictureType.PNG);
                }

                HSSFPatriarch patriarch = (HSSFPatriarch)mySheet.CreateDrawingPatriarch();
                // The anchor runs from cell (col1, row1) plus offsets dx1, dy1 to cell (col2,
                // row2) plus dx2, dy2. In HSSF, dx is in 1/1024 of the cell width and dy in 1/256
                // of its height.
                HSSFClientAnchor anchor = new HSSFClientAnchor(dx1, dy1, dx2, dy2, col1, row1, col2, row2);
                HSSFPicture pict = (HSSFPicture)patriarch.CreatePicture(anchor, pictureIdx);
            }
            catch (Exception ex)
            {
                // The reported row number is row1 minus 2, so a picture anchored at row index 5 is
                // reported as row 3.
                MessageBox.Show("第 " + (row1 - 2) + " 行简图无法导出！\n" + ex.Message, "提示");
                return false;
            }
            return true;
        }
        #endregion

        #region 保存 excel
        /// <summary>
        /// 保存 excel
        /// </summary>
        /// <param name="fileName"></param>
        public void Save(string fileName)
        {
            //写入到客户端    
            FileStream file = new FileStream(fileName, FileMode.Create);
            // FileMode.Create overwrites an existing file. Write serialises the whole workbook,
            // including every sheet created so far.
            myBook.Write(file);
            file.Close();
        }
        #endregion

        #region 页面打印设置 --无返回
        public void PrintSetup()    //无返回
        {
            // Defaults: no repeating rows, A4 portrait, the default margins of the overload below,
            // and empty footer texts.
            PrintSetup(-1, -1, -1, -1, PaperSize.A4, false, "", "", "");
        }
        public void PrintSetup(PaperSize paperSize, bool landscape, double T, double B, double L, double R, double H, double F) //无返回
        {
            // Keeps the caller's margins, but sets no repeating rows and empty footers.
            PrintSetup(-1, -1, -1, -1, paperSize, landscape, T, B, L, R, H, F, "", "", "");
        }
        public void PrintSetup(int Srow, int Erow, int Scol, int Ecol, PaperSize paperSize, bool landscape, string Ls, string Cs, string Rs) //无返回
        {
            // Default margins in inches: top 0.5, bottom 0.4, left and right 0.3, header 0.5,
            // footer 0.3.
            PrintSetup(Srow, Erow, Scol, Ecol, paperSize, landscape, 0.5, 0.4, 0.3, 0.3, 0.5, 0.3, Ls, Cs, Rs);
        }
        /// <summary>
        /// Setting both Srow and Scol to -1 means no repeating range, because the test needs their
        /// sum above -2. Any other pair, for example Srow 2 with Scol -1 (sum 1), sets
        /// RepeatingRows from the given range.
        /// </summary>
        public void PrintSetup(int Srow, int Erow, int Scol, int Ecol, PaperSize paperSize, bool landscape, double T, double B, double L, double R, double H, double F, string Ls, string Cs, string Rs)  //无返回
        {
            // Hides only the on-screen gridlines; borders that come from cell styles still show
            // and print.
            mySheet.DisplayGridlines = false;   //设置单元格的Row和Column不可见
            //excel中应用、版本为低版本（Excel97-Excel2003）：最大1-255列和 1-65536行;高版本为（Excel2007+）：最大1-16384间即（Excel2007至Excel2013以后的版本）
            //行数65535或256*256                 列数48或1024*1024

            //设置重复显示区域(即设置哪些行列可重复打印，再加上分页，就可以每页产生表头等重复性内容) rowStart cloStart-rowEnd rowEnd
            if (Srow + Scol > -2)
                mySheet.RepeatingRows = new CellRangeAddress(Srow, Erow, Scol, Ecol);        //excel打印指定行重复打印行数

            // The enum value is cast to the short paper code stored in the print settings.
            mySheet.PrintSetup.PaperSize = (short)paperSize;   //设置纸张大小 PaperSize.A3为8；
            mySheet.PrintSetup.Landscape = landscape;        //设置打印方向，true为横打；false为竖打；
            mySheet.PrintSetup.NoColor = true;               //无打印属性；
            mySheet.PrintSetup.FitWidth = 100;               // 调整为一页宽
            mySheet.PrintSetup.FitHeight = 100;              // 调整为一页高
            mySheet.FitToPage = false;       //打印时让所有行列都分页到每页上显示或每页版心里都显示
            mySheet.SetMargin(MarginType.TopMargin, T);      //上边界，值为英寸；
            mySheet.SetMargin(MarginType.BottomMargin, B);   //下边界，值为英寸；
            mySheet.SetMargin(MarginType.LeftMargin, L);     //设置为0.3英寸(标准为0.7英寸)左边界，;
            mySheet.SetMargin(MarginType.RightMargin, R);    //设置为0.3英寸(标准为0.7英寸)右边界；
            mySheet.SetMargin(MarginType.HeaderMargin, H);   //纸张页头到页眉的距离，值为英寸；
            mySheet.SetMargin(MarginType.FooterMargin, F);   //纸张页脚到页脚文字的距离，值为英寸；
            //工作表的页眉页脚

            mySheet.Footer.Left = Ls;                   //左边为Ls
            mySheet.Footer.Center = Cs;                 //中间为Cs
            mySheet.Footer.Right = Rs;                  //右边为Rs
        }
        #endregion
        #endregion

        #region 建立 单元格样式 SetCellTyle 修改过
        /// <summary>
        /// 建立 单元格样式 CellStyle
        /// </summary>
        /// <param name="fontN">字体名</param>
        /// <param name="fontZ">字体号</param>
        /// <param name="Bold">是否加粗</param>
        /// <param name="Hali">文字水平对齐的属性</param>
        /// <param name="Vali">文字垂直对齐的属性</param>
        /// <param name="WrapText">是否换行属性</param>
        /// <param name="LineStyle">边框类型（单元格周围线）</param>
        /// <returns></returns>
        public ICellStyle SetCellTyle(string fontN, short fontZ, bool Bold, HorizontalAlignment Hali, VerticalAlignment Vali, bool WrapText, BorderStyle LineStyle)
        {
            // Each call adds a new style to the workbook. .xls files hold a limited number of
            // styles, so this suits a fixed set built once, as CreateBook does, rather than one
            // call per cell.
            ICellStyle Sty = myBook.CreateCellStyle();
            IFont font;

            //形状边框
            if (LineStyle != BorderStyle.None)
            {
                // One line style is applied to all four sides; BorderStyle.None leaves the default
                // of no borders.
                Sty.BorderBottom = LineStyle;
                Sty.BorderLeft = LineStyle;
                Sty.BorderRight = LineStyle;
                Sty.BorderTop = LineStyle;
            }

            //文字属性
            if (fontN != "")
            {
                // A new font is created for each style, even when name, size and boldness repeat.
                font = myBook.CreateFont();
                font.FontHeightInPoints = fontZ;                                        //字号
                font.FontName = fontN;                                                  //字体
                font.IsBold = Bold;                                                     //是否加粗
                // Alignment and wrapping are set only inside this branch, so a style with an empty
                // font name keeps the default alignment and no wrapping.
                Sty.Alignment = Hali;                                                   //文字水平对齐方式 
                Sty.VerticalAlignment = Vali;                                           //文字垂直对齐方式
                Sty.WrapText = WrapText;                                                //自动换行
                Sty.Indention = 0;                                                      //缩进
                Sty.SetFont(font);                                                      //设置Excel中单元格的字体样式
            }
            return Sty;
        }

        #endregion

        #region 设置文件基础信息
        /// <summary>
        /// Writes to the book argument, not to myBook. The properties reach the file only when that
        /// book is written, and they replace any summary objects it already had.
        /// </summary>
        public void SetFileBase(HSSFWorkbook book)
        {
            //工作簿选项 或 文件属性的摘要设置(设置文档属性 DocumentSummaryInformation)--本来 提取 myBook 的概要信息
            DocumentSummaryInformation dsi = PropertySetFactory.CreateDocumentSummaryInformation();
            dsi.Company = "示例软件有限公司";        //公司
            book.DocumentSummaryInformation = dsi;

            //文件属性的摘要设置(设置摘要信息 SummaryInformation)--本来 提取 myBook 的详细信息
            SummaryInformation si = PropertySetFactory.CreateSummaryInformation();
            si.Author = "示例软件有限公司";           //作者（在这里你可以把作者的清单写入）
            si.ApplicationName = "NPOI";                  //编制所使用的应用程序
            si.LastAuthor = "E筋翻样";                //最后保存者信息
            si.Comments = "E筋翻样导出文件";    //备注信息
            si.Title = "E筋翻样";                          //标题
            si.Subject = "E筋翻样";                   //主题
            // The creation time is the moment of this call.
            si.CreateDateTime = System.DateTime.Now;     //创建日期（最后修改时间也是这个时间应用程序也会更新这些信息）
            book.SummaryInformation = si;
        }
        #endregion

        #region 转换datagridview控件的数据到excel
        /// <summary>
        /// 转换datagridview控件的数据到excel
        /// </summary>
        /// <param name="dgv"></param>
        /// <param name="biaoti">表格标题，表格名称</param>
        /// <param name="beizhu">表格备注,如行中没有备注，置空即可</param>
        public void DataGridViewToExcel(DataGridView dgv, string biaoti, string beizhu, string ziti)
        {
            int colcount = 0;
            int i = 0;
            int j = 0;

            // Only visible columns count, so the title merge and the date column line up with the
            // exported columns. For example, 6 columns with 2 hidden give colcount 4, a title
            // merged over columns 0 to 3, and the date in column 3.
            for (i = 0; i < dgv.ColumnCount; i++)  //隐藏的列不计算
            {
                if (dgv.Columns[i].Visible)
                    colcount++;
            }

            //标题
            SetCellValue(0, 0, biaoti, 30, "标题14");
            MergedCells(0, 0, 0, colcount - 1);

            // Row 1 is created fresh here and holds only the date cell, right-aligned in the last
            // exported column.
            SetCellValue(1, colcount - 1, "日期:" + System.DateTime.Now.ToString(" yyyy年MM月dd日"), 20, "无边框_右");

            //表头
            int k = 0;
            // The header row height uses the grid's header height in pixels, taken as points.
            IRow myHeaderRow = CreateRow(2, dgv.ColumnHeadersHeight);
            for (i = 0; i < dgv.ColumnCount; i++)
            {
                if (dgv.Columns[i].Visible)
                {
                    // ziti is the header style name; it takes effect only if it is one of the
                    // names SetCellStyle knows.
                    SetCellValue(myHeaderRow, k, dgv.Columns[i].HeaderText, ziti);
                    // Width in pixels times 35 gives NPOI's 1/256-character units: 100 pixels
                    // become 3500, about 13.7 characters.
                    mySheet.SetColumnWidth(k, dgv.Columns[i].Width * 35);   //设置列宽
                    k++;
                }
            }
            //表体――没有合并单元格
            int p = 0;
            int q = 0;
            // RowCount - 1 skips the grid's last row, the empty new-row line; with no rows the
            // loop does not run.
            for (q = 0; q < dgv.RowCount - 1; q++)     //-1去掉空行
            {
                // p counts only the exported rows, so hidden grid rows leave no gaps in the sheet.
                if (dgv.Rows[q].Visible)
                {
                    IRow myBodyRow = CreateRow(p + 3, dgv.Rows[q].Height);
                    k = 0;
                    for (i = 0; i < dgv.ColumnCount; i++)
                    {
                        if (dgv.Columns[i].Visible)
                        {
                            // Concatenating with "" turns a null cell value into an empty string
                            // and any other value into its ToString text.
                            string dgvStr = dgv[i, q].Value + "";
                            // The pattern accepts an optional minus sign, digits and an optional
                            // fraction, such as -12.5 or 300. Empty text, 1e5, .5 or 1,000 are
                            // written as text.
                            if (Regex.IsMatch(dgvStr, "^(-?\\d+)(\\.\\d+)?$"))     //判断字符串是否是数值
                                SetCellValue(myBodyRow, k, dgvStr, "数字");
                            else
                                SetCellValue(myBodyRow, k, dgvStr, "普通12");
                            k++;
                        }
                    }
                    // After the loop p equals the number of exported rows, so the remark lands
                    // right below the last one at row p + 3.
                    p++;
                }
            }
            //备注
            SetCellValue(p + 3, 0, beizhu, 20, "无边框_左");
        }
        #endregion

        #region 转换datatable的数据到excel
        /// <summary>
        /// 转换datatable的数据到excel
        /// </summary>
        /// <param name="dt"></param>
        /// <param name="biaoti">表格标题，表格名称</param>
        /// <param name="beizhu">表格备注,如行中没有备注，置空即可</param>
        public void DataTableToExcel(DataTable dt, string[] H_text, int[] coiWidth, int rowHeight, string biaoti, string beizhu, string ziti)
        {
            // Every DataTable column is exported. H_text and coiWidth must hold at least this many
            // entries, or indexing throws IndexOutOfRangeException.
            int colcount = dt.Columns.Count;

            //---------标题
            SetCellValue(0, 0, biaoti, 30, "标题14");
            MergedCells(0, 0, 0, colcount - 1);

            // As in the grid export, row 1 holds only the date, in the last column.
            SetCellValue(1, colcount - 1, "日期:" + System.DateTime.Now.ToString(" yyyy年MM月dd日"), 20, "无边框_右");

            //---------表头
            IRow thIROw = CreateRow(2, rowHeight);
            for (int i = 0; i < colcount; i++)
            {
                SetCellValue(thIROw, i, H_text[i], ziti);
                mySheet.SetColumnWidth(i, coiWidth[i] * 35);   //设置列宽
            }
            //---------表体
            for (int q = 0; q < dt.Rows.Count; q++)
            {
                // Table rows are written in order from row 3, all with the same height. For
                // example, 10 rows fill rows 3 to 12 and the remark goes to row 13.
                IRow myBodyRow = CreateRow(q + 3, rowHeight);
                for (int i = 0; i < colcount; i++)
                {
                    // DBNull formats as an empty string, so null fields become blank text cells.
                    string dgvStr = "" + dt.Rows[q][i];
                    if (Regex.IsMatch(dgvStr, "^(-?\\d+)(\\.\\d+)?$"))     //判断字符串是否是数值
                        SetCellValue(myBodyRow, i, dgvStr, "数字");
                    else
                        SetCellValue(myBodyRow, i, dgvStr, "普通12");
                }
            }
            //---------备注
            SetCellValue(dt.Rows.Count + 3, 0, beizhu, 20, "无边框_左");
        }
        #endregion
    }
}
