/*
 * Drives a CAD session through the ToCAD library for interactive drafting tasks. It connects and
 * sets a default text style, prompts for points, numbers, strings and on-screen selections, reads
 * numbers from text, dimension and leader entities, and writes length, area and label text back
 * into the drawing. Most prompts are marked by an audio cue from BoFang, which depends on
 * NewBoFang having created the shared static synthesizer. Until then, spoken cues fail inside
 * BoFang and return false. The instance fields c_Text, c_PLine, c_Line and c_Arc hold whichever
 * entity a method touched last, and they are overwritten between calls.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Media;
using System.Speech.Synthesis;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using ToCAD;

namespace EvvaNor
{
    public class Acad
    {
        // Fields
        private ToCAD.Entity c_Text;

        /// <summary>
        /// Scratch references for the polyline, line and arc most recently read or created. Every
        /// method assigns them before reading them, so no value carries meaning from one call to
        /// the next.
        /// </summary>
        private ToCAD.Entity c_PLine;
        private ToCAD.Entity c_Line;
        private ToCAD.Entity c_Arc;
        /// <summary>
        /// Shared by all instances and null until NewBoFang runs. BoFang1 dereferences it without a
        /// check, and BoFang turns the resulting exception into false.
        /// </summary>
        private static SpeechSynthesizer reader;
        /// <summary>
        /// One shared player for every instance. Assigning a new SoundLocation replaces whatever
        /// file it held before.
        /// </summary>
        private static SoundPlayer player = new SoundPlayer();

        // Methods
        public bool ConnectCAD()
        {
            // The "国标" style is activated at width factor 0.7 only after a successful connection.
            // The result of TextTypy is ignored, so a style failure still returns true.
            if (Apption.Connect(true, true))
            {
                TextTypy("国标", 0.7f);
                return true;
            }
            return false;
        }

        /// <summary>
        /// 1 minimizes the CAD window, -1 maximizes it, and any other value does nothing. This
        /// class calls it with 1 before each of its MessageBox dialogs, and any exception is
        /// swallowed.
        /// </summary>
        public void SetWindow(int s)
        {
            try
            {
                if (s == 1)
                    Apption.MinWindow();
                else if (s == -1)
                    Apption.MaxWindow();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Each call replaces the static synthesizer with a new one. Speaking an empty string right
        /// away makes a synthesizer that fails to start return false here, instead of failing
        /// silently on a later cue.
        /// </summary>
        public static bool NewBoFang()
        {
            try
            {
                reader = new SpeechSynthesizer();
                reader.SpeakAsync("");
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Converts any exception from BoFang1, including the one thrown while the reader is still
        /// null, into a false result.
        /// </summary>
        public static bool BoFang(string txt)
        {
            try
            {
                return BoFang1(txt);
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Only the exact names "讲话" and "AlertAudio1" are played as .wav files. Every other
        /// string, including cue-like names such as "音频1" or "ZaoCi1", is read aloud by the
        /// synthesizer as literal text.
        /// </summary>
        private static bool BoFang1(string txt)
        {
            bool flag = false;
            if (txt != "讲话" && txt != "AlertAudio1")
            {
                // Cancelling queued speech first makes the newest cue replace any still playing,
                // rather than queue behind it.
                reader.SpeakAsyncCancelAll();
                reader.SpeakAsync(txt);
                flag = true;
            }
            else
            {
                // For example, "AlertAudio1" resolves to <StartupPath>\Lib\语音提示\AlertAudio1.wav. A
                // missing file returns false without raising an exception.
                string text = Application.StartupPath + @"\Lib\语音提示\" + txt + @".wav";
                if (File.Exists(text))
                {
                    player.SoundLocation = text;
                    player.LoadAsync();
                    player.Play();
                    flag = true;
                }
            }
            return flag;
        }      

        /// <summary>
        /// Lets the user pick any entities on screen with no type or layer filter.
        /// </summary>
        private SelectionSet mySelectionSets()
        {
            SelectionSet ss = new SelectionSet();
            ss.SelectOnScreen();
            return ss;
        }

        /// <summary>
        /// Builds parallel filter arrays. Slot 0 always pairs code 0 with the entity type, and slot
        /// 1 (code 8 with the layer) is added only for a non-empty layer. For example, ("TEXT", "")
        /// gives {0}/{"TEXT"}, while ("PLINE", "Temp") gives {0, 8}/{"PLINE", "Temp"}.
        /// </summary>
        private static SelectionSet mySelectionSets(string entity, string layer)
        {
            SelectionSet ss = new SelectionSet();
            int n = 1;
            if (layer != "") n++;
            short[] FilterType = new short[n];
            object[] FilterData = new object[n];

            FilterType[0] = 0;
            FilterData[0] = entity;
            if (layer != "")
            {
                FilterType[1] = 8;
                FilterData[1] = layer;
            }
            
            ss.SelectOnScreen(FilterType, FilterData);
            return ss;
        }

        /// <summary>
        /// Folds an angle above π back into 0..π by its distance from 2π. For example, 3π/2 becomes
        /// |3π/2 − 2π| = π/2, and any value up to π is returned unchanged.
        /// </summary>
        private double RadianChange(double hd)
        {
            double hdj = hd;
            if (hd > Math.PI)
                hdj = Math.Abs(hdj - 2 * Math.PI);
            return hdj;
        }

        public double PointToRadian(double[] ptSt, double[] ptEd)
        {
            return ToCAD.Utility.AngleFromXAxis(ptSt, ptEd);
        }

        public int PromptInputNumber(string info, int num)
        {
            // A genuine entry of -1 cannot be told apart from the exit value, so it is also
            // replaced by the default num.
            int ll = Utility.GetInteger(info);
            if (ll == -1)//退出
                ll = num;
            return ll;
        }

        public string PromptInputString(string info, string str)
        {
            // An empty reply, such as pressing Enter, is replaced by the default str.
            string text = Utility.GetString(false, info);
            if (text == "")
                text = str;
            return text;
        }

        public void PromptMessage(string info)
        {
            try
            {
                // The entity prompt is used only to show the message. The picked entity is
                // discarded and any exception is swallowed.
                Utility.GetEntity(info);
            }
            catch
            { }
        }

        /// <summary>
        /// Adds a text style named bzys and gives it a font for the three recognised names only.
        /// For any other name the style is still added, but flag stays false, so neither the width
        /// factor bzzk nor activation is applied. The result becomes true as soon as a font is
        /// assigned, even if the later width or activation step throws.
        /// </summary>
        public bool TextTypy(string bzys, float bzzk)
        {
            bool flag = false;
            try
            {
                ToCAD.TextStyle ST;

                ST = Document.AddTextStyle(bzys);
                if (bzys == "国标")
                {
                    ST.Font = new ToCAD.FontType("gbenor.shx");
                    flag = true;
                }
                else if (bzys == "HZTXT")
                {
                    ST.Font = new ToCAD.FontType("hztxt.shx");
                    flag = true;
                }
                else if (bzys == "COMPLEX1_dwg")
                {
                    try
                    {
                        // The COMPLEX1_dwg style needs both a main font file and a big-font file.
                        // A failure to set either is reported to the user, and flag stays false.
                        ST.FontFile = "COMPLEX1.dwg";
                        ST.BigFontFile = "EXTFONT03.SHX";
                        flag = true;
                    }
                    catch
                    {
                        SetWindow(1);
                        MessageBox.Show("生态等专用字体漏拷贝===>>EXTFONT03.SHX、COMPLEX1.dwg到BigFonts和Fonts目录", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }

                if (flag)
                {
                    ST.Width = bzzk;
                    Document.ActiveTextStyle(bzys);
                }
            }
            catch
            {

            }
            return flag;
        }

        // 汉字变数据
        public string ReplaceSymbols(string pj, string yjg, string ejg, string sjg, string sijg)
        {
            // The markers are replaced in the order sijg, sjg, ejg, yjg. Order matters when one
            // marker contains another: with sjg "ab" and sijg "abc", replacing "ab" first would
            // leave "Qc" instead of "J". String.Replace throws on a null or empty marker.
            pj = pj.Replace(sijg, "J");
            pj = pj.Replace(sjg, "Q");
            pj = pj.Replace(ejg, "B");
            pj = pj.Replace(yjg, "Y");
            return pj;
        }

        /// <summary>
        /// Shows a numbered menu and runs one pick mode, returning measured or read values as
        /// strings. If reading the menu number throws, num keeps 1 (line mode). Math.Abs also maps
        /// the -1 that GetInteger gives on exit to 1. Numbers outside 0–6 return an empty list. Any
        /// exception in a mode shows its message and returns whatever was collected up to that
        /// point.
        /// </summary>
        public List<string> PickTool(double hxxk, double bzzg)
        {
            List<string> list;
            string[] array;
            list = new List<string>();
            try
            {
                SelectionSet ss;
                double[] array2 = new double[3];
                double[] array3 = new double[3];
                double[] array4 = new double[3];
                // Indices 4 and 6 share the same label. Both are area modes, but only mode 4
                // checks the entity type.
                string[] array5 = new string[]
                {
                    "文字",
                    "线",
                    "线段",
                    "多段线",
                    "面积",
                    "属性",
                    "面积"
                };
                int num = 1;
                try
                {
                    // The prompt joins index–label pairs with no separators, for example
                    // "0-文字1-线2-线段…".
                    num = Utility.GetInteger(string.Concat(new string[]
					{
						"0-",
						array5[0],
						"1-",
						array5[1],
						"2-",
						array5[2],
						"3-",
						array5[3],
						"4-",
						array5[4],
						"5-",
						array5[5],
						"6-",
						array5[6]
					}));
                }
                catch
                {
                }
                num = Math.Abs(num);
                // Temp becomes the active layer before any mode runs, so every label, line or
                // polyline drawn below lands on it.
                AddLayer("Temp", 3);
                switch (num)
                {
                    //文字
                    case 0:
                        {
                            // Collects the trimmed contents of every selected TEXT entity, in
                            // selection order.
                            ss = mySelectionSets("TEXT", "");
                            if (ss.Count > 0)
                            {
                                BoFang("音频1");
                            }
                            for (int i = 0; i < ss.Count; i++)
                            {
                                c_Text = ss[i];
                                list.Add(c_Text.TextString.Trim());
                            }
                            break;
                        }
                    //线
                    case 1:
                        {
                            // Lets the user draw up to 100 independent two-point lines. Each line
                            // is labelled with its length and drawn. The first exception from a
                            // point prompt ends the loop, and the values collected so far are
                            // kept.
                            int j = 0;
                            while (j < 100)
                            {
                                try
                                {
                                    array2 = Utility.GetPoint("");
                                    array3 = Utility.GetPoint(array2, "");
                                    // Only x and y enter the distance, so z is ignored. For
                                    // example, (0,0) to (30,40) gives √(900+1600) = 50 before it
                                    // is passed to RoundToMultiple with 5.
                                    double num2 = Math.Abs(array2[0] - array3[0]);
                                    double num3 = Math.Abs(array2[1] - array3[1]);
                                    double num4 = Publics.Acad.RoundToMultiple(Math.Sqrt(num2 * num2 + num3 * num3), 5);
                                    list.Add(num4 + "");
                                    BiaoZhuChiCun(num4 + "", array2, array3, bzzg);
                                    c_Line = Document.AddLine(array2, array3);
                                }
                                catch
                                {
                                    break;
                                }
                                j++;
                            }
                            break;
                        }
                    //线段
                    case 2:
                        {
                            // A chained path: each end point becomes the next start point. list2
                            // holds the vertices as flat x,y pairs for the polyline drawn
                            // afterwards.
                            List<double> list2 = new List<double>();
                            try
                            {
                                // Any exception, whether on the first point or part-way through
                                // the chain, jumps to the empty catch. The segments measured and
                                // labelled so far are kept.
                                array2 = Utility.GetPoint("");
                                list2.Add(array2[0]);
                                list2.Add(array2[1]);
                                BoFang("起点选取结束");
                                for (int k = 0; k < 100; k++)
                                {
                                    array3 = Utility.GetPoint(array2, "");
                                    BoFang("终点选取结束");
                                    double num5 = Math.Abs(array2[0] - array3[0]);
                                    double num6 = Math.Abs(array2[1] - array3[1]);
                                    double num7 = Publics.Acad.RoundToMultiple(Math.Sqrt(num5 * num5 + num6 * num6), 5);
                                    list.Add(num7 + "");
                                    BiaoZhuChiCun(num7 + "", array2, array3, bzzg);
                                    array2 = array3;
                                    list2.Add(array2[0]);
                                    list2.Add(array2[1]);
                                }
                            }
                            catch
                            {
                            }
                            // More than three numbers means at least two vertices. A lone start
                            // point contributes only 2 numbers, so no polyline is drawn.
                            if (list2.Count > 3)
                            {
                                double[] pts = list2.ToArray();
                                c_PLine = Document.AddLightWeightPolyline(pts);
                                c_PLine.ConstantWidth = hxxk;
                                return list;
                            }
                            break;
                        }
                    // 圆弧
                    case 3:
                        {
                            // Branches on each entity's ObjectName. Lines and polylines are
                            // labelled along their chord through BiaoZhuChiCun. Each arc asks the
                            // user for a label point. Other types are skipped.
                            ss = mySelectionSets("PLINE", "");
                            BoFang("AlertAudio1");
                            for (int l = 0; l < ss.Count; l++)
                            {
                                if (ss[l].ObjectName == "AcDbLine")
                                {
                                    c_Line = ss[l];
                                    double num4 = Publics.Acad.RoundToMultiple(c_Line.Length, 5);
                                    array2[0] = c_Line.StartPoint[0];
                                    array2[1] = c_Line.StartPoint[1];
                                    array3[0] = c_Line.EndPoint[0];
                                    array3[1] = c_Line.EndPoint[1];
                                    list.Add(num4 + "");
                                    BiaoZhuChiCun(num4 + "", array2, array3, bzzg);
                                }
                                else if (ss[l].ObjectName == "AcDbArc")
                                {
                                    c_Arc = ss[l];
                                    double num4 = Publics.Acad.RoundToMultiple(c_Arc.ArcLength, 5);
                                    array2[0] = c_Arc.StartPoint[0];
                                    array2[1] = c_Arc.StartPoint[1];
                                    array3[0] = c_Arc.EndPoint[0];
                                    array3[1] = c_Arc.EndPoint[1];
                                    list.Add(num4 + "");
                                    array4 = Utility.GetPoint("标注位置");
                                    Document.AddText("长度:" + num4, array4, bzzg);
                                }
                                else if (ss[l].ObjectName == "AcDbPolyline")
                                {
                                    c_PLine = ss[l];
                                    array2[0] = c_PLine.get_Coordinate(0)[0];
                                    array2[1] = c_PLine.get_Coordinate(0)[1];
                                    // Coordinates is a flat x,y array, so the last vertex index is
                                    // Length/2 − 1. For example, 8 numbers give 4 vertices, and
                                    // the last one is at index 3.
                                    array3[0] = c_PLine.get_Coordinate(c_PLine.Coordinates.Length / 2 - 1)[0];
                                    array3[1] = c_PLine.get_Coordinate(c_PLine.Coordinates.Length / 2 - 1)[1];
                                    double num4 = Publics.Acad.RoundToMultiple(c_PLine.Length, 5);
                                    list.Add(num4 + "");
                                    BiaoZhuChiCun(num4 + "", array2, array3, bzzg);
                                }
                            }
                            break;
                        }
                    //面积
                    case 4:
                        {
                            // The area is divided by 1,000,000 and rounded to three decimals; for
                            // example, 2,500,000 gives "2.5". Each qualifying polyline asks for
                            // its own label point.
                            ss = mySelectionSets("PLINE", "");
                            BoFang("选取多段线计面积");
                            for (int m = 0; m < ss.Count; m++)
                            {
                                if (ss[m].ObjectName == "AcDbPolyline")
                                {
                                    c_PLine = ss[m];
                                    string text = (Math.Round(c_PLine.Area / 1000000.0, 3)).ToString();
                                    array4 = Utility.GetPoint("标注位置");
                                    c_Text = Document.AddText(text + "平方米", array4, bzzg);
                                    list.Add(text);
                                }
                            }
                            // Blocks the calling thread for two seconds before the list is
                            // returned.
                            Thread.Sleep(2000);
                            break;
                        }
                    //属性
                    case 5:
                        {
                            // Text entities give their trimmed string. Xrecords give the part
                            // after the last ';' (for example, "a;b;12" gives "12", and a string
                            // with no ';' is returned whole). Every other entity is read with
                            // Measurement().
                            ss = mySelectionSets("", "");
                            BoFang("属性选取");
                            for (int n = 0; n < ss.Count; n++)
                            {
                                if (ss[n].ObjectName == "AcDbText")
                                {
                                    c_Text = ss[n];
                                    list.Add(c_Text.TextString.Trim());
                                }
                                else if (ss[n].ObjectName == "AcDbXrecord")
                                {
                                    c_Arc = ss[n];
                                    string text2 = c_Arc.TextString;
                                    array = text2.Split(new char[]{
                                        ';'
                                    });
                                    list.Add(array[array.Length - 1]);
                                }
                                else
                                {
                                    c_Line = ss[n];
                                    list.Add(c_Line.Measurement() + "");
                                }
                            }
                            break;
                        }
                    //面积
                    case 6:
                        {
                            // Same as mode 4, except that every selected entity is treated as a
                            // polyline, with no ObjectName check.
                            ss = mySelectionSets("PLINE", "");
                            BoFang("选取多段线计面积");
                            for (int m = 0; m < ss.Count; m++)
                            {
                                c_PLine = ss[m];
                                string text = (Math.Round(c_PLine.Area / 1000000.0, 3)).ToString();
                                array4 = Utility.GetPoint("标注位置");
                                c_Text = Document.AddText(text + "平方米", array4, bzzg);
                                list.Add(text);
                            }
                            Thread.Sleep(2000);
                            break;
                        }
                    default:
                        {
                            return list;
                        }
                }
                return list;
            }
            catch (Exception ex)
            {
                SetWindow(1);
                MessageBox.Show(ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            return list;
        }

        /// <summary>
        /// The highlight colour is applied only when sqhwzys ≥ 0, so the default of -1 leaves the
        /// entity's colour unchanged. Any exception, such as a cancelled pick, returns "".
        /// </summary>
        public string PickText(string info, int sqhwzys = -1)
        {
            try
            {
                c_Text = Utility.GetEntity(info);
                if (sqhwzys >= 0) c_Text.Color = sqhwzys;

                BoFang("ZaoCi1");//文字选取完成
                return c_Text.TextString;
            }
            catch
            {
                BoFang("点位取消");//点位取消
                return "";
            }
        }

        /// <summary>
        /// Unlike PickText, this does not catch exceptions, so a cancelled pick propagates to the
        /// caller.
        /// </summary>
        public double[] ClickSelectPoint(string info)
        {
            var pt = Utility.GetPoint(info);

            BoFang("ZaoCi1");//选取点完成
            return pt;
        }

        public double[] ClickSelectPoint(double[] pt, string info)
        {
            var p = Utility.GetPoint(pt, info);

            BoFang("ZaoCi1");//选取点完成
            if (p != null)
            {
                BoFang("ZaoCi1");
            }
            return p;
        }

        /// <summary>
        /// Returns 0 for entity types not handled below, and for text that IsNumeric rejects.
        /// </summary>
        private float GetNumeric(Entity ent)
        {
            float result = 0;
            // Dimensions, MText and MLeader use their override text only when it is purely numeric,
            // and fall back to the measured value otherwise. Entity types not listed here return 0.
            if (ent.ObjectName == "AcDbMText" || ent.ObjectName.EndsWith("Dimension"))
            {
                Entity e = ent;
                string qwz = e.TextOverride;
                // The override must be digits with an optional decimal part. "1200" and "12.5" are
                // parsed directly, while "", "1,200" or "-5" fall back to Measurement().
                if (qwz != "" && Regex.IsMatch(qwz, "^\\d+(\\.\\d+)?$"))
                    result = float.Parse(qwz);
                else
                    result = (float)e.Measurement();
            }
            else if (ent.ObjectName == "AcDbMLeader")
            {
                Entity e = ent;
                string qwz = e.TextOverride;
                if (qwz != "" && Regex.IsMatch(qwz, "^\\d+(\\.\\d+)?$"))
                    result = float.Parse(qwz);
                else
                    result = (float)e.Measurement();
            }
            else if (ent.ObjectName == "AcDbText")
            {
                // Reuses the shared c_Text field, so a GetNumeric call overwrites whatever text
                // entity another method left there.
                c_Text = ent;
                string str = c_Text.TextString.Trim();
                result = IsNumeric(str);
            }
            else if (ent.ObjectName == "AcDbXrecord")
            {
                Entity c_Arc = ent;
                string text = c_Arc.TextString;
                string[] array = text.Split(new char[]
                {
                    ';'
                });
                // Only the part after the last ';' is tested. For example, "x;y;350" yields 350
                // through IsNumeric.
                string str = array[array.Length - 1];
                result = IsNumeric(str);
            }
            return result;
        }

        /// <summary>
        /// Builds a table of selected text labels, then groups rows with the same 类型. Each group's
        /// first row is kept, and its 去重后数量 holds the group size. The result is sorted by 类型. The
        /// filter prompt appears only when at least one text was selected. An empty selection
        /// returns the six-column table with no rows.
        /// </summary>
        public DataTable QuantityStatistics()
        {
            DataTable list = new DataTable();
            //新增列
            list.Columns.Add("类型", typeof(string));
            list.Columns.Add("XZB", typeof(double));
            list.Columns.Add("YZB", typeof(double));
            list.Columns.Add("型号", typeof(string));
            list.Columns.Add("数量", typeof(int));
            list.Columns.Add("去重后数量", typeof(int));

            string leixing = "";
            

            BoFang("ALookAt");
            SelectionSet qdtQuantityStatistics = mySelectionSets("TEXT", "");
            //按规定格式取值
            if (qdtQuantityStatistics != null)
            {
                int x = qdtQuantityStatistics.Count;
                if (x > 0)
                {
                    leixing = PromptInputString("过滤图块名，如管箍3DGGZHBGJ80，允许模糊化如：3DGGZHBGJ8", "");                    
                }

                for (int i = 0; i < x; i++)
                {                    
                    c_Text = qdtQuantityStatistics[i];
                    string name = c_Text.TextString.Trim();
                    // Only the text before the first space is used. For example, "GG80-3 extra"
                    // becomes "GG80-3".
                    string[] array = name.Split(' ');
                    //判断是否符合，获取注记数量
                    if (array[0] != "" && array[0].Contains(leixing) || leixing == "")
                    {
                        DataRow dr = list.NewRow();
                        dr["类型"] = array[0].Trim();
                        double[] pt = c_Text.InsertionPoint;
                        dr["XZB"] = pt[0];
                        dr["YZB"] = pt[1];

                        // Splits the token at the first hyphen into a model and a trailing count.
                        // "GG80-3" gives GG80 and 3, "GG80" gives GG80 and 0, and "A-B" gives A
                        // and 0, because the hyphen is consumed and no digits follow it.
                        string pattern = @"([^-]+)-?(\d*)";
                        Match match = Regex.Match(array[0], pattern);
                        dr["型号"] = match.Groups[1].Value;

                        if (string.IsNullOrEmpty(match.Groups[2].Value))
                            dr[4] = 0;
                        else
                            dr["数量"] = match.Groups[2].Value;
                        dr["去重后数量"] = 1;
                        list.Rows.Add(dr);
                    }
                }
                //去重
                list.DefaultView.Sort = "型号, 类型";
                // Sorting by 型号 and then 类型 makes rows with equal 类型 adjacent, which the single
                // backward scan below depends on.
                DataTable newTable = list.DefaultView.ToTable();
                int sl = 0;
                // Walking from the end carries the count backwards. For three rows X, X, X, row 2
                // is removed and row 1 gets 2; then row 1 is removed and row 0 gets 3. Coordinates
                // and 数量 come from the first row of each run.
                for (int i = newTable.Rows.Count - 1; i > 0; i--)
                {                    
                    if (string.Equals(newTable.Rows[i][0].ToString(), newTable.Rows[i - 1][0].ToString()))//因为取了相同值所以这里可以只判断一次
                    {
                        sl = (int)newTable.Rows[i][5];
                        newTable.Rows[i - 1]["去重后数量"] = sl+1;
                        newTable.Rows.RemoveAt(i);
                    }
                }
                //再排序
                newTable.DefaultView.Sort = "类型";
                list = newTable.DefaultView.ToTable();
            }

            return list;
        }

        /// <summary>
        /// Starts at 1. For block references, the linear scale factor is used. For a line or leader
        /// with a positive numeric value, that value is divided by a length the user measures. For
        /// example, a leader reading 3000 over a measured 1500 gives 2. An empty selection makes
        /// ss[0] throw, and the default of 1 is kept.
        /// </summary>
        public float GetScale()
        {
            float k = 1;
            try
            {
                SelectionSet ss = mySelectionSets("INSERT", "");
                //2种可设置比例方式，块输入参照点+比例，直线，多文字线计算比例
                if (ss[0].ObjectName == "AcDbBlockReference")
                {
                    Entity e = ss[0];
                    k = (float)e.LinearScaleFactor;//线性比例因子
                }
                else if (ss[0].ObjectName == "AcDbMInsertBlock")
                {
                    Entity e = ss[0];
                    k = (float)e.LinearScaleFactor;//线性比例因子
                }
                else if (ss[0].ObjectName == "AcDbLine" || ss[0].ObjectName == "AcDbMLeader")
                {
                    float j = GetNumeric(ss[0]);
                    if (j > 0)
                    {
                        k = j / MeasuringLength1("面积比例设置", false);
                    }
                }
            }
            catch { }

            return k;
        }

        /// <summary>
        /// With fzjb true it returns the straight distance: dx 3 and dy 4 give √25.05 ≈ 5.005,
        /// truncated to 5. Otherwise it returns the larger axis span plus 0.05, truncated; for
        /// example, spans 99.96 and 10 give 100.01, which becomes 100.
        /// </summary>
        public int MeasuringLength1(string info, bool fzjb)
        {
            int length = 0;
            double[] pt = Utility.GetPoint(info);
            BoFang("选取线结束");
            double[] pt2 = Utility.GetPoint(pt, "");
            BoFang("选取线结束");
            double abc = Math.Abs(pt[0] - pt2[0]);
            double bca = Math.Abs(pt[1] - pt2[1]);
            if (fzjb)
                length = (int)Math.Sqrt(abc * abc + bca * bca+0.05);
            else
                length = (int)Math.Max(abc + 0.05, bca + 0.05);
            return length;
        }

        /// <summary>
        /// Returns {length, angle, startX, startY}. In orthogonal mode the length is the larger
        /// axis span. The angle is 0 when the horizontal span is larger and 1.571 (about π/2)
        /// otherwise, which includes equal spans.
        /// </summary>
        public double[] MeasuringLength(string info, bool fzjb)
        {
            double[] linedata = new double[2 * 2];
            double[] pt = Utility.GetPoint(info);
            BoFang("选取线结束");
            double[] pt2 = Utility.GetPoint(pt, "");
            BoFang("选取线结束");
            double abc = Math.Abs(pt[0] - pt2[0]);
            double bca = Math.Abs(pt[1] - pt2[1]);
            if (fzjb)
            {
                linedata[0] = Math.Sqrt(abc * abc + bca * bca);
                linedata[1] = Utility.AngleFromXAxis(pt, pt2);
            }
            else
            {
                linedata[0] = Math.Max(abc, bca);
                linedata[1] = abc > bca ? 0 : 1.571;
            }
            linedata[2] = pt[0];
            linedata[3] = pt[1];
            return linedata;
        }

        public void DimensionText(string layerName, string txt, double[] pt, float fontHeight, double radian)
        {
            // The given layer stays active after the call, so later drawing also lands on it.
            if (layerName != "") Document.ActiveLayer(layerName);
            c_Text = Document.AddText(txt, pt, fontHeight);
            c_Text.Rotation = radian;
        }

        public void DimensionText( string txt, double[] pt, float fontHeight, int color)
        {            
            c_Text = Document.AddText(txt, pt, fontHeight);
            c_Text.Color =color;
        }

        /// <summary>
        /// Places a length label above the middle of a segment and aligns it with the segment. The
        /// offsets are a quarter of the text height perpendicular to the segment, and 0.3 of the
        /// text height per character backwards along it. For example, "50" at height 100 moves 25
        /// up and 60 back, so the text sits roughly centred on the midpoint.
        /// </summary>
        private void BiaoZhuChiCun( string txt, double[] ptSt, double[] ptEd, double bzzg)
        {
            double[] array = new double[3];
            double num = Utility.AngleFromXAxis(ptSt, ptEd);
            int num2 = txt.ToString().Length;
            array[0] = (ptSt[0] + ptEd[0]) / 2.0;
            array[1] = (ptSt[1] + ptEd[1]) / 2.0;
            //中间坐标，方向，上偏移，转向偏移
            array = CalTranslatedPoint(array, num, bzzg * 0.25, num2 * bzzg * 0.3);
            c_Text = Document.AddText(txt, array, bzzg);
            c_Text.Rotate(array, num);
        }

        /// <summary>
        /// The ref values are not reset, so they accumulate onto what the caller passes in. A text
        /// such as "Z012" or "012" sets zhuhao. A text such as "400*600mm" sets Bcc to 400 and Hcc
        /// to 600. A later matching text overwrites an earlier one, and every matched text is
        /// recoloured.
        /// </summary>
        public void MB_PickPillarData(ref string zhuhao, ref float Bcc, ref float Hcc,int color )
        {
            BoFang("支柱数据获取");
            SelectionSet qdtModify = mySelectionSets("TEXT", "");
            int x = qdtModify.Count;
            for (int i = 0; i < x; i++)
            {
                string text1 = "";
                c_Text = qdtModify[i];
                text1 = c_Text.TextString.Trim();
                string pattern1 = "^Z?0\\d+$";
                if (Regex.IsMatch(text1, pattern1))
                {
                    Match match1 = Regex.Match(text1, pattern1);
                    zhuhao = match1.Value;

                    c_Text.Color=color;
                }

                string pattern = "^(\\d+)\\*(\\d+)\\D{0,}$";//规格
                if (Regex.IsMatch(text1, pattern))
                {
                    Match match = Regex.Match(text1, pattern);
                    Bcc = int.Parse(match.Groups[1].Value);
                    Hcc = int.Parse(match.Groups[2].Value);
                    c_Text.Color = color;
                }
            }
            // Only when a size is still 0 are two dimension selections requested. The first adds
            // its rounded values to Bcc and the second to Hcc, both on top of any value already
            // present.
            if (Bcc == 0 || Hcc == 0)
            {
                BoFang("标注图尺寸查询");//标注图尺寸查询，请显示主柱的标注
                qdtModify = mySelectionSets("AcDbDimension|AcDbRotatedDimension|AcDbAlignedDimension", "");
                for (int j = 0; j < qdtModify.Count; j++)
                {
                    Bcc = Bcc + (int)Math.Round(GetNumeric(qdtModify[j]));
                }

                BoFang("标注图尺寸查询"); //标注图尺寸查询，请显示侧柱的标注
                qdtModify = mySelectionSets("AcDbDimension|AcDbRotatedDimension|AcDbAlignedDimension", "");
                for (int k = 0; k < qdtModify.Count; k++)
                {
                    Hcc = Hcc + (int)Math.Round(GetNumeric(qdtModify[k]));
                }
            }
        }

        /// <summary>
        /// Draws the polyline and returns its area divided by 1,000,000, rounded to three decimals.
        /// </summary>
        public double MB_DrawPolyLine_GetArea(double[] pt, float lineW)
        {
            c_PLine = Document.AddLightWeightPolyline(pt);
            c_PLine.ConstantWidth = lineW;
            return Math.Round(c_PLine.Area / 1000000.0, 3);
        }

        /// <summary>
        /// Returns {area / 1,000,000, length / 1000}, each rounded to three decimals. The width is
        /// set only after both values are read.
        /// </summary>
        public double[] MB_DrawPolyLine_GetAreaLength(double[] pt, float lineW)
        {
            double[] m = new double[2];
            c_PLine = Document.AddLightWeightPolyline(pt);
            m[0] = Math.Round(c_PLine.Area / 1000000.0, 3);
            m[1] = Math.Round(c_PLine.Length / 1000.0, 3);
            c_PLine.ConstantWidth = lineW;
            return m;
        }

        /// <summary>
        /// Reads only the first selected polyline. The area scales with bl², so an area of
        /// 1,000,000 with bl 2 gives "4". The second entry joins the scaled segment lengths with
        /// commas, and Substring(1) drops the leading comma. An empty selection returns two nulls.
        /// </summary>
        public string[] MB_GetPolyLine_GetAreaLength(float bl,float lineW,int color,float bzzg)
        {
            string[] array = new string[2];
            BoFang("AlertAudio1");
            SelectionSet qdtModify = mySelectionSets("AcDbPolyline", "");
            if (qdtModify.Count > 0)
            {
                c_PLine = qdtModify[0];
                array[0] = (Math.Round(c_PLine.Area / 1000000.0 * bl * bl, 3)) + "";
                c_PLine.ConstantWidth = lineW;
                qdtModify[0].Color = color;
                List<Double> list2 = MB_DimensionLineSize(c_PLine, bl, bzzg);
                string txt = "";
                for (int i = 0; i < list2.Count; i++)
                {
                    txt = txt + "," + list2[i];
                }
                array[1] = txt.Substring(1);
            }
            return array;
        }

        /// <summary>
        /// Labels each segment with its length divided by 1000 and multiplied by bl, rounded to
        /// three decimals, and returns those lengths in vertex order.
        /// </summary>
        private List<double> MB_DimensionLineSize(Entity c_PLine, float bl,float bzzg)
        {
            List<double> txt = new List<double>();
            double[] pt = new double[3];            
            double[] pt1, pt2;
            double[] m2;
            // A closed polyline gets its first vertex appended, so the closing segment is measured
            // too. For example, a square with 8 coordinates becomes 10 coordinates and gives 4
            // segments, while an open 4-vertex polyline gives 3.
            if (c_PLine.Closed)
            {
                pt1 = c_PLine.Coordinates;
                m2 = new double[pt1.Length + 2];
                pt1.CopyTo(m2, 0);
                m2[pt1.Length] = pt1[0];
                m2[pt1.Length + 1] = pt1[1];
            }
            else
                m2 = c_PLine.Coordinates;

            double[] xPd = new double[m2.Length / 2];
            double[] yPd = new double[m2.Length / 2];

            for (int i = 0; i < m2.Length / 2; i++)
            {
                xPd[i] = m2[i * 2];
                yPd[i] = m2[i * 2 + 1];
            }

            Array.Sort(xPd);
            Array.Sort(yPd);

            double jjxz, jjyz;
            //绘制长度线
            jjxz = 0;
            jjyz = 0;
            // Each step reads the pair at i and the next pair at i+2. Stopping at Length − 3 keeps
            // i+3 inside the array.
            for (int i = 0; i < m2.Length - 3; i += 2)
            {
                jjxz = Math.Abs(m2[i + 2] - m2[i]);
                jjyz = Math.Abs(m2[i + 3] - m2[i + 1]);
                var wer = Math.Round(Math.Sqrt(jjxz * jjxz + jjyz * jjyz) / 1000.0 * bl, 3);
                txt.Add(wer);
                var str = wer.ToString();

                var chang1 = str.ToString().Length * bzzg * 0.7;                
                pt[0] = (m2[i] + m2[i + 2]) / 2.0;
                pt[1] = (m2[i + 1] + m2[i + 3]) / 2.0;
                
                pt1 = new double[3] { m2[i], m2[i + 1], 0 };
                pt2 = new double[3] { m2[i + 2], m2[i + 3], 0 };

                var jiaodu = Utility.AngleFromXAxis(pt1, pt2);//角度
                var linelength = str.Length;
                pt[0] = (pt1[0] + pt2[0]) / 2.0;
                pt[1] = (pt1[1] + pt2[1]) / 2.0;
                // Segments pointing roughly from right to left, with an angle near π, are offset
                // to the other side of the segment. Their text is then rotated by angle − π so it
                // reads upright. For example, (1000,0)→(0,0) has angle π and is drawn unrotated.
                if (jiaodu > 2.9 && jiaodu < 3.4)
                {
                    pt = CalTranslatedPoint(pt, jiaodu, -bzzg*1.2, linelength * bzzg*0.3);
                }
                else
                {
                    pt = CalTranslatedPoint(pt, jiaodu, bzzg * 0.25, linelength * bzzg*0.3);
                }

                c_Text = Document.AddText(str, pt, bzzg);

                if (jiaodu > 2.9 && jiaodu < 3.4) jiaodu -= Math.PI;
                c_Text.Rotate(pt, jiaodu);
            }

            return txt;
        }

        /// <summary>
        /// The ref values are not reset. gjmc grows from each call's texts: codes such as JLZ are
        /// appended and a single letter A–D is prefixed, so "JLZ" and "B" give "BJLZ" in either
        /// order. Each text has its own try block, so one bad text does not stop the loop.
        /// </summary>
        public void MB_PickBeamData(ref string gjmc, ref int sl, ref int ks, ref string tiao, ref float Bcc, ref float Hcc,int color)
        {
            BoFang("横梁数据获取");

            SelectionSet qdtModify = mySelectionSets("TEXT", "");
            int x = qdtModify.Count;
            for (int i = 0; i < x; i++)
            {
                try
                {
                    c_Text = qdtModify[i];
                    string ssmc = c_Text.TextString.Trim();
                    bool blu = false;
                    string pattern1 = "^(JLZ|JLT|ZYH|1)$";
                    if (Regex.IsMatch(ssmc, pattern1))
                    {
                        Match match1 = Regex.Match(ssmc, pattern1);
                        gjmc = gjmc + match1.Value;
                        blu = true;
                    }
                    string pattern0 = "^[A-D]$";
                    if (Regex.IsMatch(ssmc, pattern0))
                    {
                        Match match0 = Regex.Match(ssmc, pattern0);
                        gjmc = match0.Value + gjmc;
                        blu = true;
                    }
                    // Both sizes need 3–8 digits, and texts containing '[' are skipped. For
                    // example, "300*500" sets Bcc to 300 and Hcc to 500.
                    string pattern = "^(\\d{3,8})\\*(\\d{3,8})\\D{0,}$";
                    if (ssmc.Contains("[") == false && Regex.IsMatch(ssmc, pattern))
                    {
                        Match match = Regex.Match(ssmc, pattern);
                        Bcc = int.Parse(match.Groups[1].Value);
                        Hcc = int.Parse(match.Groups[2].Value);
                        blu = true;
                    }
                    // Accepts only a single digit after '*', followed by at least one character
                    // that is neither a digit nor a point.
                    string pattern2 = "^\\*(\\d)[^\\d.]{1,}$";
                    if (Regex.IsMatch(ssmc, pattern2))
                    {
                        Match match = Regex.Match(ssmc, pattern2);
                        sl = int.Parse(match.Groups[1].Value);
                        blu = true;
                    }
                    if (ssmc.Contains("孔") && Regex.IsMatch(ssmc, "\\d"))
                    {
                        // If this pattern does not match, Groups[1] is empty and int.Parse throws.
                        // The catch then skips this text, including its recolouring, even if an
                        // earlier pattern set blu.
                        Match match = Regex.Match(ssmc, "^(\\d+\\.?\\d{0,})X([^XxX×*]+)[01]$");
                        ks = int.Parse(match.Groups[1].Value);
                        tiao = match.Groups[2].Value;//孔选梁
                        blu = true;
                    }
                    if (blu) c_Text.Color = color;
                }
                catch { }
            }
        }

        /// <summary>
        /// Collects every text of the form "JG&lt;a&gt;-&lt;b&gt;" as {a, b, insertX, insertY}. For
        /// example, "JG50-5" gives {"50", "5", x, y}. Texts containing "JG-" or a second hyphen are
        /// excluded.
        /// </summary>
        public List<string[]> MB_NormalPositionSection(int color)
        {
            List<string[]> jgsm = new List<string[]>();
            BoFang("角钢数据获取");

            SelectionSet qdtModify = mySelectionSets("TEXT", "");
            int x = qdtModify.Count;
            for (int i = 0; i < x; i++)
            {             
                try
                {
                    c_Text = qdtModify[i];
                    string ssmc = c_Text.TextString.Trim();
                    string pattern = "^JG([^-]+)-([^-]+)$";
                    if (!ssmc.Contains("JG-") && Regex.IsMatch(ssmc, pattern))
                    {
                        string[] m = new string[4];

                        Match match = Regex.Match(ssmc, pattern);
                        m[0] = match.Groups[1].Value;
                        m[1] = match.Groups[2].Value;
                        m[2] = c_Text.InsertionPoint[0]+"";
                        m[3] = c_Text.InsertionPoint[1]+"";                      
                        jgsm.Add(m);

                        c_Text.Color = color;
                    }
                }
                catch { }
            }

            return jgsm;
        }

        /// <summary>
        /// Only the last text matching "T&lt;a&gt;-&lt;b&gt;" with numeric parts is kept; for
        /// example, "T8-12" gives {8, 12}. Non-numeric parts make double.Parse throw, and that text
        /// is skipped. With no match, {0, 0} is returned.
        /// </summary>
        public double[] MB_NormalPositionSection_tiao(int color)
        {
            double[] tb = new double[2];
            BoFang("角钢数据获取");

            SelectionSet qdtModify = mySelectionSets("TEXT", "");
            int x = qdtModify.Count;
            for (int i = 0; i < x; i++)
            {
                try
                {
                    c_Text = qdtModify[i];
                    string ssmc = c_Text.TextString.Trim();
                    string pattern = "^T([^-]+)-([^-]+)$";
                    if (!ssmc.Contains("T-") && Regex.IsMatch(ssmc, pattern))
                    {
                        Match match = Regex.Match(ssmc, pattern);
                        tb[0]= double.Parse(match.Groups[1].Value);
                        tb[1] = double.Parse(match.Groups[2].Value);

                        c_Text.Color = color;
                    }
                }
                catch
                { }
            }

            return tb;
        }
        /// <summary>
        /// Moves point1 by up_l along the left normal of direction r and by left_l backwards along
        /// r. For example, r = 0, (100,0), up 25, left 60 gives (40,25). Angles of π or more are
        /// reduced by π first, so a segment and its reverse get the same offset. The exact values
        /// π/2 and 3π/2 are handled on their own.
        /// </summary>
        private double[] CalTranslatedPoint(double[] point1, double r, double up_l, double left_l)
        {
            double[] array = new double[3];
            if (r == Math.PI / 2)
            {
                array[0] = point1[0] - up_l;
                array[1] = point1[1] - left_l;
            }
            else if (r == 3 * Math.PI / 2)
            {
                array[0] = point1[0] + up_l;
                array[1] = point1[1] + left_l;
            }
            else
            {
                if (r >= Math.PI)
                {
                    r -= Math.PI;
                }
                if (r < Math.PI / 2)
                {
                    array[0] = point1[0] - up_l * Math.Sin(r) - left_l * Math.Cos(r);
                    array[1] = point1[1] + up_l * Math.Cos(r) - left_l * Math.Sin(r);
                }
                else
                {
                    r = Math.PI - r;
                    array[0] = point1[0] + up_l * Math.Sin(r) - left_l * Math.Cos(r);
                    array[1] = point1[1] + up_l * Math.Cos(r) + left_l * Math.Sin(r);
                }
            }
            return array;
        }
        /// <summary>
        /// Plain decimals need at least two integer digits, matched in groups of 2–4 digits. "120",
        /// "12345" and "12.75" match, while "5" and ".5" do not and return 0.
        /// </summary>
        private int IsNumeric(string str)
        {
            int num = 0;
            if (str != null && str != "" && Regex.IsMatch(str, "^((?<1>(\\d{2,4})+(\\.\\d+)?)|(1/8|\\d+/\\d+))$"))
            {
                Match match = Regex.Match(str, "^((?<1>(\\d{2,4})+(\\.\\d+)?)|(1/8|(\\d+)/(\\d+)))$");
                str = match.Value;
                if (str.Contains("/"))
                    num = Publics.Acad.RoundToMultiple((double)float.Parse(str), 1);
                else
                    num = Publics.Acad.RoundToMultiple(double.Parse(str), 1);
            }
            return num;
        }
        /// <summary>
        /// The colour is applied only when it is above -1. The layer is made active either way, so
        /// later drawing lands on it.
        /// </summary>
        public void AddLayer(string layerName, int color = -1)
        {
            ToCAD.Layer layer = Layers.Add(layerName);
            if (color > -1) layer.Color = color;
            Document.ActiveLayer(layerName);
        }

        /// <summary>
        /// An empty layerName leaves the current active layer in place. Otherwise the layer is
        /// created or reused and activated with the same colour as the polyline. A Thickness of -1,
        /// the default, leaves thickness unset.
        /// </summary>
        public void DrawPolyLine(string layerName, double[] pt, float width, int color = -1, float Thickness = -1)
        {
            if (layerName != "") AddLayer(layerName, color);
            c_PLine = Document.AddLightWeightPolyline(pt);
            c_PLine.ConstantWidth = width;
            if (color > -1) c_PLine.Color = color;
            if (Thickness > -1) c_PLine.Thickness = Thickness;
        }
    }
}
