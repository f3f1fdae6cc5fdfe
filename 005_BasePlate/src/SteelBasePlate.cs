/*
 * Supports drawing and labelling bar lines in an editor. SteelLineEndGrip draws, beside its
 * SteelLine, the end treatments and the lengths measured between the line's JeTou entries.
 * DrawSteelLineTool is a static command helper. Its static fields hold defaults shared across
 * calls. Keyword input at the first prompt changes those defaults through InputString, and Draw
 * builds each new SteelLine from them and adds it inside one record. SteelFenBu is a separate
 * entity holding a number label and filtered description lines; it draws them as a circled label
 * above multiline text, saves them with a version flag and turns them into JianTu rows.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Snow;
using Grand;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace BasePlate
{
    /// <summary>
    /// Grip that also annotates the SteelLine assigned to it; SteelLine must be set before Draw
    /// runs, because Draw reads it without a null check.
    /// </summary>
    class SteelLineEndGrip : Grip
    {
        internal SteelLine SteelLine;
        public SteelLineEndGrip(Point3d pt, object obj) : base(pt, obj)
        {
        }
        public override void Draw(Geometry g, double z)
        {
            base.Draw(g, z);
            var line = SteelLine;

            // n is the unit direction of the line and n2 its perpendicular, reversed when
            // Geometry.Reading(n) returns 1, so the side n2 points to depends on the line's
            // direction.
            var n = line.Vector.Normal();
            var n2 = n.Rotate90();
            if (Geometry.Reading(n) == 1)
                n2 *= -1;
            // End treatments are drawn by this grip only while SteelEnd.isShowEnd is false; the
            // start end uses the start point and the right end the end point.
            if (!SteelEnd.isShowEnd)
            {
                if (line.LEnd != null)
                    line.LEnd.DrawWg(g, line.StartPoint, n, n2, true, (int)line.LineWidth);
                if (line.REnd != null)
                    line.REnd.DrawWg(g, line.EndPoint, n, n2, false, (int)line.LineWidth);
            }
            #region 绘制接头及间距
            // p walks from the start point along n and len holds the length still left; both
            // advance by each entry's X.
            var p = line.StartPoint;
            var len = line.Length;
            if (line.JeTouCount > 0)
            {
                for (int i = 0; i < line.JeTouCount; i++)
                {
                    var joint = line.GetJeTou(i);
                    if (i == 0)
                    {
                        // The first label spans from the start to X - BW but shows X + BW plus the
                        // left end's length for ZJ1; for example X = 3000 and BW = 500 give a span
                        // of 2500 labelled 3500 before the end length is added.
                        var p2 = p + n * (joint.X - joint.BW);
                        int le = (int)(joint.X + joint.BW);
                        if (line.LEnd != null)
                        {
                            le += line.LEnd.Length((int)line.JBZJ.ZJ1);
                        }
                        Geometry.DrawLineString(g, le.ToString(), p, p2, line.TextHeight3, false, line.LineWidth * 2 + line.TextHeight3, 0.7);
                    }

                    // p and len are updated before the last-entry check, so the closing label
                    // starts at the last entry's position.
                    p += n * joint.X;
                    len -= joint.X;
                    if (i == line.JeTouCount - 1)
                    {
                        // The closing label runs from BW before the last position to the end
                        // point.
                        var p1 = p - n * joint.BW;
                        // With two distinct positive custom lengths the label shows both values
                        // joined by "|". Each value is the custom length plus BW minus the
                        // distance already walked: CustomLen_1 = 6000, BW = 500 and 3000 walked
                        // give 3500.
                        if (line.CustomLen_1 > 0 && line.CustomLen_2 > 0 && line.CustomLen_1 != line.CustomLen_2)
                        {
                            var le1 = (int)(p - line.StartPoint).Length();
                            var le2 = (int)line.CustomLen_1 + (int)joint.BW - le1;
                            var le3 = (int)line.CustomLen_2 + (int)joint.BW - le1;
                            if (line.REnd != null)
                            {
                                var le4 = line.REnd.Length((int)line.JBZJ.ZJ1);
                                le2 += le4;
                                le3 += le4;
                            }
                            Geometry.DrawLineString(g, Utility.GetLen_1(le2, true) + "|" + Utility.GetLen_1(le3, true), p1, line.EndPoint, line.TextHeight3, false, line.LineWidth * 2 + line.TextHeight3, 0.7);

                        }
                        else
                        {
                            // Otherwise the closing value is the remaining length plus BW, plus
                            // the right end's length when one is set.
                            var le5 = (int)(len + joint.BW);
                            if (line.REnd != null)
                            {
                                le5 += line.REnd.Length((int)line.JBZJ.ZJ1);
                            }
                            Geometry.DrawLineString(g, Utility.GetLen_1(le5, true).ToString(), p1, line.EndPoint, line.TextHeight3, false, line.LineWidth * 2 + line.TextHeight3, 0.7);
                        }
                    }
                    // Each entry's own text is drawn at fixed height 100 over a two-unit span
                    // centred on its position.
                    Geometry.DrawLineString(g, joint.ToString(), p - n, p + n, 100, false, line.LineWidth * 2 + 30, 0.7);
                }

            }
            #endregion
        }
    }
    /// <summary>
    /// 绘制钢筋辅助工具
    /// </summary>
    static class DrawSteelLineTool
    {
        /// <summary>
        /// 提供编号获取
        /// </summary>
        internal static Func<string> GetHao = null;
        /// <summary>
        /// 提供钢筋数据
        /// </summary>
        internal static SL_2JB_2ZJ_JJ JBZJ = (SL_2JB_2ZJ_JJ)"4B14 @ 100";
        /// <summary>
        /// 钢筋起步
        /// </summary>
        internal static uint QiBu = 50;
        /// <summary>
        /// 两端包覆
        /// </summary>
        internal static int SBao = 0, EBao = 0;
        /// <summary>
        /// 提供起始钢筋端点做法
        /// </summary>
        internal static SteelEnd LEnd = null;
        /// <summary>
        /// 提供终止钢筋端点做法
        /// </summary>
        internal static SteelEnd REnd = null;
        /// <summary>
        /// 提供接头数据
        /// </summary>
        internal static JointType JType = JointType.Daje;
        /// <summary>
        /// 提供接头数据
        /// </summary>
        internal static string JText = "";
        /// <summary>
        /// 提供预裁
        /// </summary>
        internal static int YanCai = 9000;
        /// <summary>
        /// 绘制钢筋
        /// </summary>
        /// <param name="t"></param>
        internal static void Draw(Editor t)
        {
            // Any prompt ending without an OK status, or two picked points closer than 10 units,
            // leaves Draw without adding anything.
            var p1 = GetPoint(t);
            if (p1.Status != PromptStatus.OK)
                return;
            var p2 = t.GetPoint("指定第2点", p1.Value);
            if (p2.Status != PromptStatus.OK)
                return;
            if ((p1.Value - p2.Value).Length() < 10)
                return;
            var n = (p2.Value - p1.Value).To2d().Normal();
            var d = Vector2d.Reading(n);//方向
            var sp = p1.Value.To2d();
            var ep = p2.Value.To2d();
            // After the swap n is reversed as well, so sp to ep still runs along n.
            if (d == -1)//如果不是向上或者向右,则翻转
            {
                sp = p2.Value.To2d();
                ep = p1.Value.To2d();
                n = n.R();
            }
            SteelLine line = new SteelLine(JBZJ.SL_2JB_2ZJ, sp, ep, 0.5);//不会翻转
            // SBao and EBao pull the ends inward along n: a 1000-long line with both set to 25
            // becomes 950 long.
            line.StartPoint = sp + n * SBao;
            line.EndPoint = ep - n * EBao;
            // Copies are stored so each line gets its own end objects rather than the static
            // defaults.
            line.LEnd = SteelEnd.Copy(LEnd);
            line.REnd = SteelEnd.Copy(REnd);
            #region 设置根数
            // A count of 0 in the shared data means the count is taken from a second pair of
            // picked points instead.
            if (JBZJ.SL == 0)
            {

                var p3 = t.GetPoint("指定布筋起始L位置");
                if (p3.Status != PromptStatus.OK)
                    return;
                var p4 = t.GetPoint("指定布筋终止H位置", p3.Value);
                if (p4.Status != PromptStatus.OK)
                    return;
                if ((p3.Value - p4.Value).Length() < 10)
                    return;
                // The range is measured across the bar direction, using n turned by 90 degrees.
                SetSL(line, n.Rotate90(), p3.Value.To2d(), p4.Value.To2d());//设置根数
            }
            #endregion
            // Set here as well so lines that skip SetSL still get YuanCai and their JeTou entries.
            line.YuanCai = YanCai;
            line.JeTouJiShuan(JType, JText);//设置接头
            #region 设置编号
            if (GetHao != null)
                line.NumString = GetHao();
            #endregion
            // The add sits between StartRecord and EndRecord so it is recorded as one step.
            t.StartRecord();
            t.AddEntity(line);
            t.EndRecord();
        }
        /// <summary>
        /// 获取钢筋数据
        /// </summary>
        /// <param name="t"></param>
        /// <returns></returns>
        static PromptPointResult GetPoint(Editor t)
        {
            // Each keyword reply is handed to InputString and the prompt is shown again with the
            // updated data; the first non-keyword result is returned.
            var p1 = t.GetPoint("指定起点或[信息]<" + JBZJ.ToString() + ">");
            while (p1.Status == PromptStatus.Keyword)
            {
                InputString(p1.StringResult);
                p1 = t.GetPoint("指定起点或[信息]<" + JBZJ.ToString() + ">");
            }
            return p1;
        }
        /// <summary>
        /// 设置根数
        /// </summary>
        /// <param name="line"></param>
        /// <param name="n"></param>
        /// <param name="sp"></param>
        /// <param name="ep"></param>
        /// <returns></returns>
        static bool SetSL(SteelLine line, Vector2d n, Point2d sp, Point2d ep)
        {
            // Both picked points are projected on n relative to the line start; their distance
            // minus QiBu at each end is the length to fill. Projections 0 and 1100 with QiBu 50
            // leave 1000, and JJ = 100 then calls Utility.GetSL(1000, 100, 0.3).
            var a1 = n * (sp - line.StartPoint);
            var a2 = n * (ep - line.StartPoint);
            var le = Math.Abs(a1 - a2);
            le -= QiBu * 2;
            // Nothing is changed unless the remaining length exceeds QiBu and the spacing is above
            // 10; the result only reports whether SL is positive afterwards, and Draw does not use
            // it.
            if (le > QiBu && JBZJ.JJ > 10)
            {
                line.SL = Utility.GetSL((int)le, (int)JBZJ.JJ, 0.3);
                line.BZstring = "@" + JBZJ.JJ;
                line.YuanCai = YanCai;
                line.JeTouJiShuan(JType, JText);//设置接头
            }

            return line.SL > 0;
        }
        /// <summary>
        /// 输入钢筋数据
        /// </summary>
        /// <param name="txt"></param>
        static void InputString(string txt)
        {
            // Text whose conversion gives a positive ZJ1 is taken as full data: ZJ1, ZJ2, JB1 and
            // JB2 are always copied, SL and JJ only when positive.
            var sl_2jb_2zj_jj = (SL_2JB_2ZJ_JJ)txt;
            if (sl_2jb_2zj_jj.ZJ1 > 0)
            {
                if (sl_2jb_2zj_jj.SL > 0)
                    JBZJ.SL = sl_2jb_2zj_jj.SL;
                JBZJ.ZJ1 = sl_2jb_2zj_jj.ZJ1;
                JBZJ.ZJ2 = sl_2jb_2zj_jj.ZJ2;
                JBZJ.JB1 = sl_2jb_2zj_jj.JB1;
                JBZJ.JB2 = sl_2jb_2zj_jj.JB2;
                if (sl_2jb_2zj_jj.JJ > 0)
                    JBZJ.JJ = sl_2jb_2zj_jj.JJ;
                return;//钢筋数据
            }
            // Otherwise the trimmed text must match one pattern in full: "@150" sets the spacing
            // to 150, "@5" is ignored because the spacing must exceed 10, "12" sets the count to
            // 12, and "12a" changes nothing.
            txt = txt.Trim();
            const string isNumber = @"\d+";
            const string isNumber_bf = @"@(?<result>\d+)";
            if (Regex.IsMatch(txt, isNumber_bf))
            {
                Match m = Regex.Match(txt, isNumber_bf);
                if (m.Length == txt.Length)
                {
                    var jj = (uint)Convert.ToInt32(m.Groups["result"].Value);
                    if (jj > 10)
                        JBZJ.JJ = jj;
                }
            }
            else if (Regex.IsMatch(txt, isNumber))
            {
                Match m = Regex.Match(txt, isNumber);
                if (m.Length == txt.Length)
                    JBZJ.SL = (uint)Convert.ToInt32(m.Value);
            }


        }
    }
    /// <summary>
    /// 钢筋图的编号和钢筋描述
    /// </summary>
    [SnowAttribute(IsOutBook = true)]
    class SteelFenBu : Entity
    {
        /// <summary>
        /// 基点
        /// </summary>
        Point2d inPoint;
        /// <summary>
        /// 编号
        /// </summary>
        string bianhao = "";
        /// <summary>
        /// 钢筋描述
        /// </summary>
        string text = "";
        /// <summary>
        /// 编号与描述的文字高度
        /// </summary>
        int[] textHeight = new int[] { 200, 200 };
        /// <summary>
        /// 旋转角度
        /// </summary>
        double angle;
        internal SteelFenBu() { }
        /// <summary>
        /// 创建钢筋编号和描述标志
        /// </summary>
        /// <param name="pt">基点</param>
        /// <param name="hao">编号</param>
        /// <param name="txt">钢筋描述</param>
        internal SteelFenBu(Point2d pt, double a, string hao, string txt)
        {
            this.bianhao = hao.Trim();
            this.text = SetString(txt);
            this.inPoint = pt;
            this.angle = a;
        }
        /// <summary>
        /// 判断编号内容是否相同
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        internal bool Identical(object e)
        {
            // Only the filtered description text is compared; number, heights, angle and position
            // are ignored.
            if (e == null || !(e is SteelFenBu))
                return false;
            var fenbu = (SteelFenBu)e;
            return fenbu.text == this.text;
        }
        /// <summary>
        /// 过滤字符串
        /// </summary>
        /// <param name="v"></param>
        /// <returns></returns>
        string SetString(string v)
        {
            if (string.IsNullOrWhiteSpace(v))
                return "";
            // Keeps only lines containing this pattern and rebuilds each from groups 2 to 5 plus
            // "@" plus group 7, so a space or "@" separator becomes "@": "4B14 150" becomes
            // "4B14@150". Lines whose group 3 or 4 is "0" are dropped, text outside the match is
            // lost, and kept lines are joined with '\n'.
            var isStr = @"((HPB|HRB|HRBF|CPB|CRB|JPB|JRB|KL|L)?(\d+)(Φ|A|B|C|D|[\u0082-\u0085]|\d|\w)(\d+)(@|\s*)(\d+))";
            var strs = v.Split('\n');
            var sres = "";
            foreach (var item in strs)
            {
                if (Regex.IsMatch(item, isStr))
                {
                    var m = Regex.Match(item, isStr);
                    if (m.Groups[3].Value != "0" && m.Groups[4].Value != "0")
                    {
                        if (sres != "")
                            sres += '\n';
                        sres += m.Groups[2].Value + m.Groups[3].Value + m.Groups[4].Value + m.Groups[5].Value + "@" + m.Groups[7].Value;
                    }
                }
            }
            return sres;
        }
        /// <summary>
        /// 绘制钢筋编号和配筋
        /// </summary>
        /// <param name="g"></param>
        public override void Draw(Geometry g)
        {
            // The push and pop bracket a move to inPoint and a rotation about Z by angle, so the
            // drawing below uses local coordinates.
            g.PushMatrix();
            g.Translated(inPoint.To3d());
            g.Rotated(new Vector3d(0, 0, 1), angle);
            var w = Geometry.GetStringWidth(this.Name, textHeight[0], 0.7);
            // The circle radius is half the diagonal of the label box: a width of 400 at height
            // 200 gives about 223.6, so the circle centred at (0, r) encloses the name.
            var r = new Vector2d(w / 2, textHeight[0] / 2).Length();
            g.EditText(0);
            g.DrawString(Name, new Point3d(0, r, 0), textHeight[0], 0, 0.7, 5);
            g.DrawCircle(new Point3d(0, r, 0), r);
            g.EditText(1);
            // The description is drawn at the origin, below the circle; when empty, the Text
            // getter's placeholder is drawn instead.
            g.DrawMString(JB.Replace(Text, true), new Point3d(0, 0, 0), textHeight[1], 0, 0.7, 9);
            g.PopMatrix();
        }
        /// <summary>
        /// 接收编辑
        /// </summary>
        /// <param name="txt"></param>
        /// <param name="data"></param>
        /// <returns></returns>
        public override bool ReceiveInput(string txt, object data)
        {
            // data must be a boxed int: 0 sets the number and any other value sets the description
            // after JB.Replace(txt, false); input is always accepted.
            var type = (int)data;
            if (type == 0)
                Name = txt;
            else
                Text = JB.Replace(txt, false);
            return true;
        }
        /// <summary>
        /// 编号
        /// </summary>
        [Browsable(false)]
        internal string Name
        {
            // The getter shows a placeholder when the number is empty, and the setter maps that
            // placeholder back to empty so it is never stored.
            get
            {
                if (string.IsNullOrWhiteSpace(bianhao))
                    return "钢筋编号";
                return bianhao;
            }
            set
            {
                value = value.Trim();
                if (value == "钢筋编号")
                    value = "";
                bianhao = value.Trim();
            }
        }
        /// <summary>
        /// 钢筋描述
        /// </summary>
        [Browsable(false)]
        internal string Text
        {
            get
            {
                if (string.IsNullOrWhiteSpace(text))
                    return "钢筋配筋";
                return text;
            }
            set
            {
                // Text assigned here goes through SetString, so lines not matching the pattern are
                // discarded.
                text = SetString(value);
            }
        }
        /// <summary>
        /// 编号
        /// </summary>
        [Category("钢筋文字"), DisplayName("编号")]
        [EntityAttribute(Matching = true)]
        public string NumString
        {
            // Same storage as Name, but an empty number reads as "" rather than the placeholder.
            get
            {
                if (string.IsNullOrWhiteSpace(bianhao))
                    return "";
                return bianhao;
            }
            set
            {
                value = value.Trim();
                if (value == "钢筋编号")
                    value = "";
                bianhao = value.Trim();
            }
        }
        /// <summary>
        /// 钢筋的描述Text
        /// </summary>
        [Category("钢筋文字"), DisplayName("钢筋描述")]
        [EntityAttribute(Matching = true)]
        [Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor))]
        public string Text2
        {
            get
            {
                if (string.IsNullOrWhiteSpace(text))
                    return "";
                // Stored text uses '\n'; the property shows and accepts "\r\n" for the multiline
                // editor.
                return text.Replace("\n", "\r\n");
            }
            set
            {
                text = SetString(value.Replace("\r\n", "\n"));
            }
        }
        /// <summary>
        /// 文字高度
        /// </summary>
        [Category("钢筋文字"), DisplayName("编号字高")]
        [EntityAttribute(Matching = true)]
        public int TextHeight1
        {
            get
            {
                return textHeight[0];
            }
            set
            {
                // Heights are made positive and at least 10: -300 becomes 300 and -5 becomes 10.
                textHeight[0] = Math.Max(10, Math.Abs(value));
            }
        }
        /// <summary>
        /// 文字高度
        /// </summary>
        [Category("钢筋文字"), DisplayName("描述字高")]
        [EntityAttribute(Matching = true)]
        public int TextHeight2
        {
            get
            {
                return textHeight[1];
            }
            set
            {
                textHeight[1] = Math.Max(10, Math.Abs(value));
            }
        }
        /// <summary>
        /// 文字角度
        /// </summary>
        [Category("钢筋文字"), DisplayName("角度")]
        [EntityAttribute(Matching = true)]
        public int Angle
        {
            get
            {
                // Stored in radians and shown in whole degrees, truncated: 0.5 rad reads as 28.
                return (int)(angle / Math.PI * 180);
            }
            set
            {
                angle = value / 180.0 * Math.PI;
            }
        }
        public override void GetGripPoints(List<Grip> grips)
        {
            // A single grip sits at the base point; MoveGripPoints ignores which grip moved and
            // shifts inPoint by the offset.
            grips.Add(new Grip(this, inPoint.To3d(), 0));
        }
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            inPoint += offset;


        }
        /// <summary>
        /// 写入文件
        /// </summary>
        /// <param name="f"></param>
        public override void WriteFiele(Snow.SnowFile f)
        {
            base.WriteFiele(f);
            // Layout: version 1 as Int16, base point, both heights, angle, number, text; ReadFiele
            // reads the same order.
            f.WriteInt16(1);
            f.WritePoint2d(inPoint);
            f.WriteInt32(textHeight[0]);
            f.WriteInt32(textHeight[1]);
            f.WriteDouble(angle);
            f.WriteString(bianhao);
            f.WriteString(text);
        }
        /// <summary>
        /// 读出文件
        /// </summary>
        /// <param name="f"></param>
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            var v = f.ReadInt16();
            inPoint = f.ReadPoint2d();
            textHeight[0] = f.ReadInt32();
            textHeight[1] = f.ReadInt32();
            // A stream whose version is 0 has no angle, so the angle is skipped and keeps its
            // current value.
            if (v > 0)
                angle = f.ReadDouble();
            bianhao = f.ReadString();
            text = f.ReadString();
        }
        public override void Transform(Matrax3d m)
        {
            // Only the base point is transformed; angle and text heights stay unchanged whatever
            // rotation or scale m holds.
            inPoint = inPoint.Transform(m);
        }
        internal void GetLiaoBiao(List<object> outS)
        {
            if (string.IsNullOrWhiteSpace(text))
                return;
            // This pattern differs from SetString's: group 4 also accepts '-' and lacks the
            // character range. Each matching line with non-zero groups 3 and 4 yields one JianTu:
            // BH from the number, Cang from group 7, JB from group 4 with ZJ from group 5, SL from
            // the whole match via Utility.Val, and a single LEN entry equal to Cang. Empty text
            // adds nothing.
            var isStr = @"((HPB|HRB|HRBF|CPB|CRB|JPB|JRB|KL|L)?(\d+)(Φ|A|B|C|D|\d|\w|-)(\d+)(@|\s*)(\d+))";
            var strs = text.Split('\n');
            foreach (var item in strs)
            {
                if (Regex.IsMatch(item, isStr))
                {
                    Match m = Regex.Match(item, isStr);
                    if (m.Groups[3].Value != "0" && m.Groups[4].Value != "0")
                    {
                        var jle = new JianTu();
                        jle.BH = bianhao;
                        jle.BZ = "";
                        jle.Cang = (int)Utility.Val(m.Groups[7].Value);
                        jle.JB = new JB_ZJ((JB)m.Groups[4].Value, (float)new ZJ((m.Groups[5].Value)));
                        jle.SL = (int)Utility.Val(m.Groups[1].Value);
                        jle.LEN = new string[] { jle.Cang.ToString() };
                        outS.Add(jle);
                    }
                }
            }
        }
    }
}
