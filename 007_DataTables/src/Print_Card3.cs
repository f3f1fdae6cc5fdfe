/*
 * Prints label cards from the rows of dgvPrint, either one label per printed page or several
 * labels laid out in a column-by-row grid on each page. HeadTextSplit loads and sorts the label
 * layout members into Fm_list. ComputeTotalPage derives geshu, the labels per page, and the page
 * total. Each PrintPage call then hands one row at a time to liaopaidayin. liaopaidayin first
 * copies that row's cells into shared fields and then draws every layout member. The text, QR code
 * and barcode helpers read those shared fields, so they only see the current row after
 * liaopaidayin has refreshed them.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Text;

using System.Xml.Serialization;

using toxls;
using liaopai;
using Ediagram;
using Publics;


namespace DataTables
{
    /// <summary>
    /// Label printer built on Print_Base; it relies on the base's currentRow, currentPage,
    /// totalPage and geshu counters, which advance across successive PrintPage events.
    /// </summary>
    public class Print_Card3:Print_Base
    {
        /// <summary>
        /// sf1 centres text inside a member's rectangle; sf takes the alignment of each free-text
        /// member just before it is drawn.
        /// </summary>
        StringFormat sf1, sf;
        /// <summary>
        /// Values for the row being drawn, set at the start of liaopaidayin and read by erweima,
        /// Lp_String and zifubianliangjiexi.
        /// </summary>
        string xuhao, tiaoma;
        string xlcd, gg, gsjs, zgs, kg;
        /// <summary>
        /// Grid size parsed from Lb_lpbj; the constructor sets both to 1, so they stay 1 when the
        /// pattern does not match.
        /// </summary>
        int hangshu, lieshu;


        // 开始打印前，先进行条码类型拆分，将第一页拆分到Fm_list中
        public override void HeadTextSplit()
        {
            // The layout file is chosen by the style name Lb_lpys plus the ".lpys" extension under
            // the configuration path.
            OpenFile(Publics.EssInfo.confPath + TableSetup.Lb_lpys + ".lpys");

            // Members are drawn in list order, so this sort fixes which member paints over
            // another.
            Fm_list.Sort(new LaPaiComparer());
            yjwzhtp();      // 判断第一张标签中有没有遇见位置和图片
            liaopaibiaoti();

            // An empty QR content setting is replaced by a default field list; erweima only checks
            // which names this string contains.
            if (TableSetup.Ewmnr == "")
                TableSetup.Ewmnr = "明细表ID,完整编号,层级,类别,行号,序列,尺寸规格,单重,钢板净重,总重,编号,楷印,检验,填写,日期,客户,样板件,标记,";
        }

        // 计算总页数
        public override void ComputeTotalPage()
        {
            // In single-label mode each row is its own page, so the count is RowCount - 1 with one
            // label per page.
            if (TableSetup.Lb_lpbj == "不分页")
            {
                totalPage = dgvPrint.RowCount - 1;
                geshu = 1;
            }
            else
            {
                // Matches text ending in "*columns*rows", e.g. "A4*2*3" gives lieshu 2 and hangshu
                // 3; anything else leaves geshu and totalPage unchanged.
                string ageStr = @"^(.+)\*([0-9]{1,10})\*([0-9]{1,10})$";
                if (System.Text.RegularExpressions.Regex.IsMatch(TableSetup.Lb_lpbj, ageStr))
                {
                    System.Text.RegularExpressions.Match ma = System.Text.RegularExpressions.Regex.Match(TableSetup.Lb_lpbj, ageStr);
                    lieshu = DataGridViewHelper.IsNumeric(ma.Groups[2].Value);
                    hangshu = DataGridViewHelper.IsNumeric(ma.Groups[3].Value);

                    geshu = lieshu * hangshu;
                    // Adding 0.499 before rounding makes a partly filled last page count as a
                    // page: 13 labels at 6 per page gives 2.167 + 0.499 = 2.666, which rounds to
                    // 3.
                    totalPage = (int)Math.Round((dgvPrint.RowCount - 1) / (double)geshu + 0.499, 0);
                }
            }
        }

        public override void YeMaFanWei()
        {
            // Passes the labels-per-page count so the base can turn a page range into a row range.
            ymfw(geshu);
        }




        public override void dgvPrinter_PrintPage(object sende, PrintPageEventArgs e)
        {
            Graphics g = e.Graphics;

            // Grid mode: fill up to geshu slots on this page, stopping early when the rows run
            // out.
            if (TableSetup.Lb_lpbj != "不分页")    //以下是分页
            {
                int i = 0;
                int shu = 0;
                int lie = 0;
                for (i = 0; (i < geshu) && currentRow < dgvPrint.RowCount; i++)  //该打印一页
                { //当前该打印的页数在允许范围内
                    // Slots fill left to right and then downward; with lieshu 2, slot 3 lands in
                    // grid row 1, column 1.
                    shu = i / lieshu;
                    lie = i % lieshu;
                    // Only rows whose gjjt cell holds a byte array are drawn; the row still uses
                    // up its slot either way.
                    if (dgvPrint["gjjt", currentRow].Value is Byte[] && dgvPrint["gjjt", currentRow].Value + "" != "") //gjjt序列号，gjjt[0](prt文件版本号)42
                    {
                        liaopaidayin(e, PLeft+(int)Lp_xy.width * lie,PTop + (int)Lp_xy.height * shu, (byte[])dgvPrint["gjjt", currentRow].Value);
                    }

                    currentRow++;
                }
                currentPage++;  //指定打印的页数

                Font f = new Font("宋体", 12);
                // Footer names are drawn with their signature images placed after the text,
                // roughly 18 units per character of the name.
                if (shy != "")
                {
                    g.DrawString(shy, f, DrawBrush, PLeft + 25, PHeigh - PBottom + 5);
                    if (shyqm != null)
                        g.DrawImage(shyqm, PLeft + 25 + shy.Length * 18, PHeigh - PBottom - 5, 100, 40);
                }
                if (fyy != "")
                {
                    g.DrawString(fyy, f, DrawBrush, PLeft+210, PHeigh - PBottom + 5);
                    if (fyyqm != null)
                        g.DrawImage(fyyqm, PLeft + 210 + fyy.Length * 18, PHeigh - PBottom - 5, 100, 40);
                }
                // currentPage was already incremented above, so currentPage - 1 is the page just
                // printed.
                g.DrawString("第" + (currentPage - 1) + "/" + totalPage + "页  " + time, f, DrawBrush, e.PageBounds.Width / 2 + 90, PHeigh - PBottom + 10);
            }
            else
            {    //不分页一个标签打印一次
                if (dgvPrint["gjjt", currentRow].Value is Byte[] && dgvPrint["gjjt", currentRow].Value + "" != "") //gjjt序列号，gjjt[0](prt文件版本号)42
                {
                    liaopaidayin(e, PLeft, PTop, (byte[])dgvPrint["gjjt", currentRow].Value);
                }
                currentRow++;
            }
            // Printing continues while rows remain below RowCount - 1, the same limit
            // ComputeTotalPage counts against.
            if (currentRow < dgvPrint.RowCount - 1)
            {
                e.HasMorePages = true;
            }
            else
            {
                dayinjiyingbianju(0);//在此做物理边距校正
                // Resets the page counter for the next print run, never below 1.
                currentPage = Math.Max(staPage, 1);
                e.HasMorePages = false;
            }
        }


        /// <summary>
        /// Builds the QR text for the current row from the fields named in Ewmnr, joining the parts
        /// with "?", and draws it scaled into the member's rectangle.
        /// </summary>
        private void erweima(PrintPageEventArgs e, LaPai_String LPstr, int x, int y, Byte[] gjjt) //二维码码签
        {
            string neirong = "";
            // The detail data can only be obtained by decoding the row's gjjt bytes into a diagram
            // list.
            if (TableSetup.Ewmnr.Contains("明细表ID,"))  //包含明细表ID的话需要解释gjjt才能拿到
            {
                List_diagram lis = List_diagram.ExRead(gjjt);
                neirong = MingXiBiao.bianjiaoshuju(lis, dgvPrint["gjjt", currentRow].Value + "", gg.Substring(0, 1), gg.Substring(1), gjjt);//gg ：规格厚度
            }
            // The conversion to the management format happens only when the detail text is longer
            // than 5 characters.
            if (neirong.Length > 5)//将数据转换成管理端格式
            {
                neirong = MingXiBiao.ToGLDData(xuhao, neirong, gg.Substring(1), DataGridViewHelper.TextSplit(gsjs, "/", 0));//将数据转换成管理端格式
                string jsgg = gsjs;
                if (neirong.Contains("ZL"))
                {
                    string[] vdsvv = gsjs.Split('*');//分割 吨数
                    // gsjs is split on '*': the first part minus 1 gives suochi, and the second
                    // part, if present, becomes the spec text, otherwise "5mm".
                    int suochi = DataGridViewHelper.TextToInt(vdsvv[0]) - 1;    //长度0为正式长度，切割毛料形状只存在于桩表格中  
                    neirong = MingXiBiao.jisuansuochi1(neirong, suochi);//得到钢板净重
                    if (vdsvv.Length > 1)
                    {
                        jsgg = vdsvv[1];  //吨数规格
                    }
                    else jsgg = "5mm";
                }


                // gg is expected to be a letter followed by a number; 'A' gives 1 and 'B' gives 2,
                // and float.Parse throws if the rest is not numeric.
                int zyz = gg.ToCharArray()[0] - 64;//转ASCII
                float zhd = float.Parse(gg.Substring(1));//厚度规格
                // For example, gg "B12" gives zyz 2 and zhd 12, so kezhiG is 48, while "A12" gives
                // 30.
                double kezhiG = zyz == 1 ? zhd * 2.5 : zhd * 4;//克重规格
                neirong = TableSetup.C_ID + "/P/" + B_bh + "/" + xuhao + "/" + zyz + "/" + zhd + "/" + jsgg + "/" + neirong + "/" + Math.Round(kezhiG) + "/" + xlcd + "/" + zgs;//管理端格式
            }


            if (TableSetup.Ewmnr.Contains("PID+TID") && TableSetup.PID_TID!="")
            {
                neirong += "?" + TableSetup.PID_TID + "?" + "P" + "?" + xuhao + "?" + zgs + "?";
            }

            if (TableSetup.Ewmnr.Contains("楷印")) neirong += "?" + TableSetup.Lb_lpyj;  //楷印

            if (TableSetup.Ewmnr.Contains("填写") || TableSetup.Ewmnr.Contains("项目名称")) neirong += "?" + TableSetup.Lb_xmmc;

            if (TableSetup.Ewmnr.Contains("完整编号"))    //完整编号
            {
                neirong += "?" + B_dh + "-" + B_lc + "-" + B_lb;
            }

            if (TableSetup.Ewmnr.Contains("尺寸规格")) //规格
            {
                neirong += "?" + gg;
            }

            if (TableSetup.Ewmnr.Contains("钢种")) //钢种
            {
                neirong += "?" + xlcd+"?";
            }

            if (TableSetup.Ewmnr.Contains("总重"))   //总重
            {
                neirong += "?" + zgs+"?";
            }

            if (TableSetup.Ewmnr.Contains("重量")) neirong += "?" + kg + "?";  //添加重量

            if (TableSetup.Ewmnr.Contains("工件号"))
            {
                neirong += (TableSetup.linshi == "数字无序" ? "?" + dgvPrint["gjh", currentRow].Value + "?" : "?" + dgvPrint["gjh", currentRow].Value + "?");
            }

            if (TableSetup.Ewmnr.Contains("行号"))
            {
                neirong += "?" + dgvPrint["hangNo", currentRow].Value + "?";
            }
            // Content of two characters or fewer produces no QR code; otherwise a 60x60 module
            // matrix is stretched to the member's width and height.
            if (neirong.Length > 2)
            {
                ZXing.Common.BitMatrix byteMatrix = new ZXing.MultiFormatWriter().encode(neirong, ZXing.BarcodeFormat.QR_CODE, 60, 60);
                RectangleF rf = new RectangleF((int)x + ((LaPaiMember)LPstr).Spoint.X, (int)y + ((LaPaiMember)LPstr).Spoint.Y, ((LaPaiMember)LPstr).Width, ((LaPaiMember)LPstr).Heigth);
                e.Graphics.DrawImage(toBitmap(byteMatrix), rf);
            }
        }
        /// <summary>
        /// 单个标签打印
        /// </summary>
        /// <param name="e"></param>
        /// <param name="LPstr"></param>
        private void Lp_String(PrintPageEventArgs e, LaPai_String LPstr, int x, int y)
        {
            // These placeholders are rewritten on the layout member itself, so the new text stays
            // in Fm_list for every later label.
            if (LPstr.Text == "强度等级") LPstr.Text = "Q345";
            else if (LPstr.Text == "标准代号") LPstr.Text = "GB/T 8918-2006";
            else if (LPstr.Text == "收货单位") LPstr.Text = "钢铁公司";

            string neirong = zifubianliangjiexi(LPstr.Text) ;

            Font font1;
            // Font size is half the member height; bold 宋体 is capped, so a height of 40 gives size
            // 20, which is then drawn at 12.
            int fontsi = (int)Math.Round(((LaPaiMember)LPstr).Heigth / 2.0);
            if (LPstr.Text == "尺寸规格")
                font1 = new Font("Times New Roman", fontsi, FontStyle.Regular);
            else font1 = new Font("宋体", fontsi > 14 ? 12 : fontsi, FontStyle.Bold);

            // The rectangle is at least 30 high so a single line still fits.
            RectangleF rf = new RectangleF((int)x + ((LaPaiMember)LPstr).Spoint.X, (int)y + ((LaPaiMember)LPstr).Spoint.Y, ((LaPaiMember)LPstr).Width, Math.Max(((LaPaiMember)LPstr).Heigth, 30));
            SizeF sf;
            // 这段处理的比较复杂，参考显示标题的原版，为表格和输入框的显示标签服务
            // 当显示宽度(NT) 不够显示 文字宽度(PT)，或者是表格显示时，在显示标签内回车显示
            if (LPstr.Text.Contains("总重") || LPstr.Text.Contains("件数及件数"))
            {
                // These two members take their text directly from the row's cells instead of from
                // zifubianliangjiexi.
                if (LPstr.Text.Contains("件数及件数"))
                    neirong =dgvPrint["jsak", currentRow].Value+"" ; 
                else
                    neirong = dgvPrint["zg", currentRow].Value + "" ;

                if (neirong.Length > 0)
                {
                    sf = e.Graphics.MeasureString(neirong, font1);
                    // The shrink rules apply for the ".bmtp" style or when the text is wider than
                    // the member.
                    if (TableSetup.Lb_lpys == ".bmtp" || (sf.Width > ((LaPaiMember)LPstr).Width))
                    {
                        // ".bmtp" text under 31 characters uses a third of the size above 20
                        // characters, otherwise half.
                        if (TableSetup.Lb_lpys == ".bmtp" && neirong.Length<31)
                        {
                            if (neirong.Length > 20)
                                e.Graphics.DrawString(neirong, new Font("宋体", fontsi / 3, FontStyle.Bold), DrawBrush, rf, sf1);
                            else
                                e.Graphics.DrawString(neirong, new Font("宋体", fontsi / 2, FontStyle.Bold), DrawBrush, rf, sf1);
                        }
                        else
                        {
                            if (neirong.Length > 26)
                                e.Graphics.DrawString(neirong, new Font("宋体", 9f, FontStyle.Regular), DrawBrush, rf, sf1);
                            else
                                e.Graphics.DrawString(neirong, font1, DrawBrush, rf, sf1);
                        }
                        // Returns so the general drawing below does not draw the same text a
                        // second time.
                        return;
                    }

                }
            }

            if (neirong.Length > 0)
            {
                sf = e.Graphics.MeasureString(neirong, font1);
                // Text wider than the member gets one more font-size of height, so the centred
                // string can wrap onto a second line.
                if (sf.Width > ((LaPaiMember)LPstr).Width)
                    rf.Height = rf.Height + fontsi;
                e.Graphics.DrawString(neirong, font1, DrawBrush, rf, sf1);
            }
        }

        /// <summary>
        /// Replaces placeholder words in a layout text with values for the current row; the first
        /// three checks each apply, then only the first matching branch of the else-if chain runs.
        /// </summary>
        private string zifubianliangjiexi(string str) //解释标签格式中的字符变量
        {
            if (str.Contains("拓荒牛")) str = str.Replace("拓荒牛", TableSetup.Lb_xmmc);
            if (str.Contains("发货单编号")) str = str.Replace("发货单编号", B_dh);

            if (str.Contains("层级")) str = str.Replace("层级", B_lc);
            if (str.Contains("板license=")) str = str.Replace("板license=", B_bh);
            else if (str.Contains("件license=")) str = str.Replace("件license=", B_lb);
            else if (str == "规格") str = gg;
            else if (str == "楷印") str = dgvPrint["kyj", currentRow].Value + "";
            else if (str == "发货单编号+层级+发货件license=") str = B_dh + "-" + B_lc + "-" + B_lb;
            else if (str == "钢种") str = dgvPrint["gzyt", currentRow].Value + "";
            else if (str == "炉号") str = xlcd;
            else if (str == "强度等级" || str == "标准代号") str = TableSetup.Lb_lpyj;
            else if (str == "收货单位")
            {
                // The receiving unit is filled only when the setting is on, B_bh is not "Hafei",
                // and the gzdw cell's Tag is non-empty; otherwise it becomes empty and nothing is
                // drawn.
                if (TableSetup.Lpxsfgzf && B_bh != "Hafei" && dgvPrint["gzdw", currentRow].Tag + "" != "")
                    str = dgvPrint["gzdw", currentRow].Tag + "";
                else
                    str = "";
            }
            else if (str.Contains("序号")) str = str.Replace("序号", xuhao);
            else if (str.Contains("尺寸*代表数据的合理范围")) str = str.Replace("代表数据的合理范围", gsjs);
            else if (str.Contains("尺寸规格")) { str = str.Replace("尺寸规格", xlcd.Contains("40") ? gsjs : zgs); }
            else if (str.Contains("重量")) //包含重量，为磅单样式，不含则不生成
            {
                // Weight text appears only when Lpxszl is set; otherwise the empty result makes
                // the caller skip the member.
                if (TableSetup.Lpxszl) str = str.Replace("重量", kg);
                else str = "";
            }
            return str;
        }

        /// <summary>
        /// 把一个标签打印到图形上  新
        /// </summary>
        /// <param name="e"></param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        private void liaopaidayin(PrintPageEventArgs e, int x, int y, Byte[] gjjt)
        {

            sf1.LineAlignment = StringAlignment.Center;
            sf1.Alignment = StringAlignment.Center;
            // Caches the row's cells before the member loop, because the helpers called below read
            // these fields rather than the grid.
            xuhao = dgvPrint["xh", currentRow].Value + "";
            // The barcode text is B_bh followed by the serial padded to 4 digits, e.g. serial "7"
            // gives "0007".
            tiaoma = B_bh + xuhao.PadLeft(4,'0');
            xlcd = dgvPrint["gzyt", currentRow].Value + "";//显示钢种
            gg = dgvPrint["clhd", currentRow].Value + "";
            gsjs = dgvPrint["khd", currentRow].Value + "";  //钢板理论宽度
            zgs = dgvPrint["zg", currentRow].Value + "";
            kg = dgvPrint["jzzl", currentRow].Value + "";

            for (int i = 0; i < Fm_list.Count; i++)//画表单
            {
                if (Fm_list[i] is LaPai_String)
                {
                    LaPai_String LPstr = (LaPai_String)Fm_list[i];
                    if (LPstr.Text == "图型")
                    {
                        lis = List_diagram.ExRead(gjjt);
                        lis.ChangeBili(1.2);
                        // Shifts the diagram down by half the gap between the row height and the
                        // larger of the diagram height and Lb_hg.
                        int heit = (dgvPrint.Rows[currentRow].Height- Math.Max(lis.diaHeight, TableSetup.Lb_hg))/2;//行高与图形高度之差的一半，用于垂直偏移
                        lis.DiagramPaint(e.Graphics, (int)x + (int)((LaPaiMember)LPstr).Spoint.X, (int)y + (int)((LaPaiMember)LPstr).Spoint.Y + heit, true);
                    }
                    else if (LPstr.Text == "二维码")  //二维码
                    {
                        erweima(e, LPstr, x, y, gjjt);
                    }
                    else if (LPstr.Text == "条码")
                    {
                        // Draws a Code 39 barcode of tiaoma at the member's position and height.
                        MingXiBiao.DrawCode39(e.Graphics, tiaoma,
                            (int)x + (int)((LaPaiMember)LPstr).Spoint.X, (int)y + (int)((LaPaiMember)LPstr).Spoint.Y, (int)((LaPaiMember)LPstr).Heigth);
                    }
                    else
                    {
                        Lp_String(e, LPstr, x, y);
                    }

                }
                else if (Fm_list[i] is LaPai_String1)
                {
                    LaPai_String1 LPList = (LaPai_String1)Fm_list[i];
                    // sf is shared across members, so each free-text member sets its own alignment
                    // just before drawing.
                    sf.Alignment = LPList.StringAlignment;
                    string neirong = zifubianliangjiexi(LPList.Text);// 文字变量解释特定字
                    if (neirong.Length > 0)
                    {
                        // The "条形码" member is drawn as text in a barcode font at the member's own
                        // font size.
                        if (LPList.Text == "条形码")   e.Graphics.DrawString(neirong,
                            new Font("3 of 9 Barcode", LPList.Font.Size, FontStyle.Regular),
                            new SolidBrush(Color.Black), x + ((LaPaiMember)LPList).Spoint.X, y + ((LaPaiMember)LPList).Spoint.Y, sf);
                        else e.Graphics.DrawString(neirong, LPList.Font, new SolidBrush(Color.Black),
                            x + ((LaPaiMember)LPList).Spoint.X, y + ((LaPaiMember)LPList).Spoint.Y, sf);
                    }
                }
                else if (Fm_list[i] is LaPai_Image)
                {
                    LaPai_Image LPimage = (LaPai_Image)Fm_list[i];
                    if (LPimage.Image != null)
                        e.Graphics.DrawImage(LPimage.Image, x + ((LaPaiMember)LPimage).Spoint.X, y + ((LaPaiMember)LPimage).Spoint.Y, ((LaPaiMember)LPimage).Width, ((LaPaiMember)LPimage).Heigth);
                }
                else if (Fm_list[i] is LaPai_Line)
                {
                    LaPai_Line LPline = (LaPai_Line)Fm_list[i];
                    // Lines and rectangles use the base class pen p, offset by the label origin.
                    e.Graphics.DrawLine(p, x + ((LaPaiMember)LPline).Spoint.X, y + ((LaPaiMember)LPline).Spoint.Y,
                        x + ((LaPaiMember)LPline).Epoint.X, y + ((LaPaiMember)LPline).Epoint.Y);

                }
                else if (Fm_list[i] is LaPai_Rectangle)
                {
                    LaPai_Rectangle LPrect = (LaPai_Rectangle)Fm_list[i];
                    e.Graphics.DrawRectangle(p, x + ((LaPaiMember)LPrect).Spoint.X, y + ((LaPaiMember)LPrect).Spoint.Y,
                        ((LaPaiMember)LPrect).Width, ((LaPaiMember)LPrect).Heigth);
                }

            }
        }
        public Print_Card3()
        {
            sf1 = new StringFormat();
            sf = new StringFormat();
            // Defaults of 1 keep the slot arithmetic in grid mode valid until a layout pattern
            // supplies real dimensions.
            hangshu = 1;
            lieshu = 1;
        }
    }

}
