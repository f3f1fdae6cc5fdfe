using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Grand;
using Snow;

namespace BasePlate
{
    public class WallGrapControl : UserControl
    {
        public enum WallProperty_WanGou
        {
            对向, 自动判断, 箍筋型, U型
        }

        /// <summary>
        /// Every property reads and writes the "墙钢筋图" section of Utility.Option directly, so the
        /// panel has no state of its own. A fresh instance shows the last saved values.
        /// </summary>
        internal class WallProperty
        {
            [DisplayName("编号")]
            [EntityAttribute(Mark = 0)]
            [Category("水平筋")]
            public string Name
            {
                get { return (string)Utility.Option["墙钢筋图", "大样编号"]; }
                set
                {
                    Utility.Option["墙钢筋图", "大样编号"] = (BVal)value.Trim();
                }
            }

            /// <summary>
            /// The slots fill in order, and the first slot whose JJ is 0 ends the list. When slot 1
            /// is empty, the result is a single default built from "1".
            /// </summary>
            public SL_2JB_2ZJ_JJ[] GetJbs()
            {
                SL_2JB_2ZJ_JJ jb1 = (SL_2JB_2ZJ_JJ)Utility.Option["墙钢筋图", "水平筋1"].ToString();
                if (jb1.JJ == 0) return new SL_2JB_2ZJ_JJ[] { (SL_2JB_2ZJ_JJ)"1" };
                SL_2JB_2ZJ_JJ jb2 = (SL_2JB_2ZJ_JJ)Utility.Option["墙钢筋图", "水平筋2"].ToString();
                if (jb2.JJ == 0) return new SL_2JB_2ZJ_JJ[] { jb1 };
                SL_2JB_2ZJ_JJ jb3 = (SL_2JB_2ZJ_JJ)Utility.Option["墙钢筋图", "水平筋3"].ToString();
                if (jb3.JJ == 0) return new SL_2JB_2ZJ_JJ[] { jb1, jb2 };
                return new SL_2JB_2ZJ_JJ[] { jb1, jb2, jb3 };
            }
            [Category("水平筋")]
            [DisplayName("水平筋")]
            [EntityAttribute(Mark = 1)]
            public string JBJJ
            {
                // Mirrors GetJbs as text: "a", "a@b" or "a@b&c".
                get
                {
                    SL_2JB_2ZJ_JJ jb1 = (SL_2JB_2ZJ_JJ)Utility.Option["墙钢筋图", "水平筋1"].ToString();
                    if (jb1.JJ == 0) return "1";
                    SL_2JB_2ZJ_JJ jb2 = (SL_2JB_2ZJ_JJ)Utility.Option["墙钢筋图", "水平筋2"].ToString();
                    if (jb2.JJ == 0) return jb1.ToString();
                    SL_2JB_2ZJ_JJ jb3 = (SL_2JB_2ZJ_JJ)Utility.Option["墙钢筋图", "水平筋3"].ToString();
                    if (jb3.JJ == 0) return string.Format("{0}@{1}", jb1, jb2);
                    return string.Format("{0}@{1}&{2}", jb1, jb2, jb3);
                }
                set
                {

                    // Create consumes value through ref, so each later part is parsed from the
                    // leftover text. All three slots are always written, which means a shorter
                    // entry clears slots that held values before.
                    string jb1 = ""; string jb2 = ""; string jb3 = "";
                    SL_2JB_2ZJ_JJ? parsed1 = SL_2JB_2ZJ_JJ.Create(ref value, "@");
                    if (parsed1.HasValue)
                    {
                        SL_2JB_2ZJ_JJ part1 = parsed1.Value;
                        jb1 = part1.ToString();
                        SL_2JB_2ZJ_JJ? parsed2 = SL_2JB_2ZJ_JJ.Create(ref value, "&");
                        if (parsed2.HasValue)
                        {
                            SL_2JB_2ZJ_JJ part2 = parsed2.Value;
                            jb2 = part2.ToString();
                            SL_2JB_2ZJ_JJ? parsed3 = SL_2JB_2ZJ_JJ.Create(ref value);
                            if (parsed3.HasValue) jb3 = parsed3.Value.ToString();
                        }
                    }
                    Utility.Option["墙钢筋图", "水平筋1"] = (BVal)jb1;
                    Utility.Option["墙钢筋图", "水平筋2"] = (BVal)jb2;
                    Utility.Option["墙钢筋图", "水平筋3"] = (BVal)jb3;

                }
            }

            [Category("水平筋")]
            [DisplayName("层高")]
            [EntityAttribute(Mark = 2)]
            public uint Height
            {
                get { return (uint)Utility.Option["墙钢筋图", "层高"]; }
                set { Utility.Option["墙钢筋图", "层高"] = (BVal)value; }
            }
            [DisplayName("墙宽")]
            [EntityAttribute(Mark = 3)]
            [Category("水平筋")]
            public uint Width
            {
                get { return (uint)Utility.Option["墙钢筋图", "墙宽"]; }
                set { Utility.Option["墙钢筋图", "墙宽"] = (BVal)value; }
            }

            [Category("水平筋")]
            [DisplayName("保护层(两端)")]
            public int BF
            {
                get { return (int)Utility.Option["墙钢筋图", "顶保护层"]; }
                set
                {
                    Utility.Option["墙钢筋图", "顶保护层"] = (BVal)value;
                }
            }

            [Category("水平筋")]
            [DisplayName("保护层(侧面)")]
            public int BF2
            {
                get { return (int)Utility.Option["墙钢筋图", "侧保护层"]; }
                set
                {
                    Utility.Option["墙钢筋图", "侧保护层"] = (BVal)value;
                }
            }

            [Category("水平筋")]
            [DisplayName("弯钩长度")]
            [EntityAttribute(Mark = 4)]
            public string WG
            {
                get { return (string)Utility.Option["墙钢筋图", "弯钩长度"]; }
                set
                {
                    // Any "o" is removed first. A plain number or number-d-number that evaluates
                    // to 0 is rejected and the old value is kept. Other text is stored as entered,
                    // and "" means no hook.
                    value = value.Trim().Replace("o", "");

                    if (value != "" && Regex.IsMatch(value, @"^\d+\s*([d]?\d+\s*)?$"))
                    {
                        if (Exp.Eval(value, false ,"d", 10) == 0) return;
                    }
                    Utility.Option["墙钢筋图", "弯钩长度"] = (BVal)value;
                }
            }
            [DisplayName("弯钩方向")]
            [Category("水平筋")]
            public WallProperty_WanGou Fang
            {
                // Stored as the enum's int value, so reordering the enum members changes how saved
                // settings are read.
                get { return (WallProperty_WanGou)(int)Utility.Option["墙钢筋图", "弯钩方向"]; }
                set { Utility.Option["墙钢筋图", "弯钩方向"] = (BVal)(int)value; }
            }
            [EntityAttribute(Mark = 5)]
            [Category("水平筋")]
            [DisplayName("拉钩")]
            public string LaGou
            {
                get { return (string)Utility.Option["墙钢筋图", "拉钩"]; }
                set { Utility.Option["墙钢筋图", "拉钩"] = (BVal)WallGrap.LaGouFormat(value); }
            }
            [EntityAttribute(Mark = 4)]
            [Category("水平筋")]
            [DisplayName("搭接长度")]
            public string DaJie
            {
                get { return (string)Utility.Option["墙钢筋图", "搭接长度"]; }
                set
                {
                    value = value.Trim();
                    if (value != "")
                    {
                        // The expression is evaluated with d as 10. A result under 50 clears the
                        // lap length.
                        int s = (int)Exp.Eval(value, false, "d", 10);
                        if (s < 50) value = "";
                    }
                    Utility.Option["墙钢筋图", "搭接长度"] = (BVal)value;
                }
            }
            [EntityAttribute(Mark = 6)]
            [Category("立筋")]
            [DisplayName("立筋")]
            public string LijinJB
            {
                get { return (string)Utility.Option["墙钢筋图", "立筋"]; }
                set
                {
                    // Text that can't be parsed leaves the stored value untouched. The first "n/m"
                    // left after extraction is appended after a space, and GetLiJin reads it back.
                    JB_2ZJ_JJ? parsed = JB_2ZJ_JJ.Extract(ref value, true);
                    if (!parsed.HasValue) return;
                    string s = parsed.ToString();

                    if (Regex.IsMatch(value, @"\d+/\d+"))
                    {
                        Match match = Regex.Match(value, @"\d+/\d+");
                        s += " " + match.Value.ToLower();
                    }
                    Utility.Option["墙钢筋图", "立筋"] = (BVal)s;
                }
            }

            [Category("立筋")]
            [DisplayName("起步距")]
            [EntityAttribute(Mark = 7)]
            public uint LiQB
            {
                get { return (uint)Utility.Option["墙钢筋图", "起步距"]; }
                set { Utility.Option["墙钢筋图", "起步距"] = (BVal)value; }
            }
            [Category("立筋")]
            [EntityAttribute(Mark = 8)]
            [DisplayName("立筋尺寸")]
            public string LijinTJE
            {
                get { return (string)Utility.Option["墙钢筋图", "立筋尺寸"]; }
                set
                {
                    // Both parses consume the same value through ref. The first part is required,
                    // and the second is optional and joined with "上于".
                    string s = (new WallGrapPoint.LIJIN(ref value, true)).ToString();
                    string s2 = s;
                    if (s == "") return;

                    s = (new WallGrapPoint.LIJIN(ref value, false)).ToString();
                    if (s != "") s2 += "上于" + s;

                    Utility.Option["墙钢筋图", "立筋尺寸"] = (BVal)s2;

                }
            }

            [DisplayName("备注")]
            [EntityAttribute(Mark = 9)]
            [Category("立筋")]
            public string Beizu
            {
                get { return (string)Utility.Option["墙钢筋图", "备注"]; }
                set
                {
                    Utility.Option["墙钢筋图", "备注"] = (BVal)value.Trim();
                }
            }

            public void GetLiJin(out JB_2ZJ_JJ jb, out uint pai)
            {
                string jbjj = LijinJB;
                JB_2ZJ_JJ? parsed = JB_2ZJ_JJ.Extract(ref jbjj, true);
                if (!parsed.HasValue)
                {
                    // Used when the stored 立筋 text can't be parsed.
                    jb = (JB_2ZJ_JJ)"6@250";
                    pai = 2;
                }
                else
                {

                    jb = parsed.Value;
                    if (System.Text.RegularExpressions.Regex.IsMatch(jbjj, @"\d+/\d+"))
                    {
                        Match match = Regex.Match(jbjj, @"\s*(\d+)/(\d+)\s*");
                        // The count is the numerator of "n/m". Without an "n/m" part the count is
                        // 1.
                        pai = (uint)Grand.Text.Val(match.Groups[1].Value);
                    }
                    else
                    {
                        pai = 1;
                    }
                }
            }
            public int GetWg(float zj)
            {
                if (WG == "") return 0;
                // Only the "<number>d" form is scaled by the bar diameter zj. Anything else,
                // including "10d5", goes to Grand.Text.Val.
                if (Regex.IsMatch(WG, @"^\s*[\d\.]+d\s*$"))
                {
                    return (int)Exp.Eval(WG, false, "d", zj);
                }
                return (int)Grand.Text.Val(WG);
            }
        }

        public WallGrapControl()
        {
            InitializeComponent();
        }
        void WallGrapControl_Load(object sender, EventArgs e)
        {

            // Values come from Utility.Option, so the grid opens with the last saved settings.
            propertyGrid1.SelectedObject = new WallProperty();

        }
        string GetHao()
        {
            WallProperty Properties = (WallProperty)propertyGrid1.SelectedObject;
            string hao = Properties.Name;
            string oldhao = hao;
            // A blank name gives "", and a name that doesn't match the pattern is returned
            // unchanged without being rewritten.
            if (string.IsNullOrWhiteSpace(hao)) { return ""; }

            // Accepts "a-b-c" or "a-n#b-c". The middle field is what gets returned, so "3-12-5"
            // yields "12".
            string 正则 = @"^(\d+)\-((\d+#)?\d+)\-\d+$";
            if (Regex.IsMatch(hao, 正则))
            {
                Match match = Regex.Match(hao, 正则);
                string 序号 = match.Groups[2].Value;

                oldhao = new Regex(正则).Replace(hao, 序号, 1);

                int h = (int)Grand.Text.Val(序号.Substring(match.Groups[3].Value.Length)) + 1;

                // The stored name is rewritten before returning, using the middle field plus one.
                hao = match.Groups[1].Value + "-" + match.Groups[3].Value + h.ToString() + "-" + hao.Substring(hao.LastIndexOf('-') + 1);

                Properties.Name = hao;
                // Reassigning SelectedObject makes the grid show the rewritten name.
                propertyGrid1.SelectedObject = Properties;
            }

            return oldhao.Trim();
        }

        private void button1_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("绘图-钢筋图", null);
            // Command returns null when the drawing command can't start, and the tool is then not
            // armed.
            if (draw == null) return;
            DrawWallGrapTool.SetValue(
                (WallProperty)propertyGrid1.SelectedObject
                , GetHao);
            draw.Command(DrawWallGrapTool.Draw);
        }

        private void button3_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("修改-删水平筋", null);
            if (draw == null) return;
            XiuGaiTool.SetValue(null, RemovePickedSteelLine);
            draw.Command(XiuGaiTool.Draw);
        }
        bool RemovePickedSteelLine(Entity e, Editor doc, Point3d fpt)
        {
            if (e is WallGrap)
            {
                WallGrap 墙体钢筋 = (WallGrap)e;
                SteelLine steelLine = 墙体钢筋.PickSteelLine(doc, fpt);
                if (steelLine != null)
                {
                    // The undo record must be added before the bar is removed so it holds the
                    // prior state. Returning true tells the tool the pick was handled.
                    doc.AddRecord(new RevokeModify(e));
                    墙体钢筋.RemoveSteelLine(steelLine);
                    e.Created();

                    return true;
                }
            }
            return false;
        }
        private void button2_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("绘图-立筋", null);
            if (draw == null) return;
            DrawWallGrapPointTool.SetValue((WallProperty)propertyGrid1.SelectedObject);
            draw.Command(DrawWallGrapPointTool.Draw);
        }



        private void button4_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("绘图-墙筋 采集", null);
            if (draw == null) return;
            draw.Command(OutLiaoBiaoWallTool.Draw);
        }

        private void contextMenuStrip1_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            PropertyGrid propertyGrid = (PropertyGrid)contextMenuStrip1.SourceControl;
            GridItem propertySelected = propertyGrid.SelectedGridItem;
            if (propertySelected == null || propertySelected.PropertyDescriptor == null)
            {
                e.Cancel = true;
                return;
            }
            // Properties without an EntityAttribute (the two covers and the hook direction) leave
            // isCanOp false, so the menu is cancelled for them.
            var properInfos = propertyGrid.SelectedObject.GetType().GetProperty(propertySelected.PropertyDescriptor.Name);
            bool isCanOp = false;
            if (properInfos != null && properInfos.CanWrite && properInfos.CanRead)
            {
                var entity = (EntityAttribute[])properInfos.GetCustomAttributes(typeof(EntityAttribute), false);
                if (null != entity && entity.Length > 0)
                {
                    Property_Big = entity[0].Mark;
                    // Marks 1 and 4 never open the menu. The second item is hidden every time the
                    // menu opens.
                    if (Property_Big != 1 && Property_Big != 4)
                    {
                        contextMenuStrip1.Items[1].Visible = false;
                        isCanOp = true;
                    }
                }
            }

            if (!isCanOp)
            {
                e.Cancel = true;
                return;
            }

            Property_Name = propertySelected.PropertyDescriptor.Name;
            Property_Value = propertySelected.Value;
        }

        /// <summary>
        /// Indexed by the EntityAttribute Mark of the picked property, so entry n must match Mark
        /// n. An empty entry means the match command selects items but copies nothing.
        /// </summary>
        string[] 匹配S = new[] { 
            "编号",
            "",
            "层高",
            "墙宽",
            "",
            "拉钩",
            "",
            "起步距",
            "立筋尺寸",
            "备注" };
        string Property_Name = "";
        object Property_Value = null;
        int Property_Big = 0;
        private void 匹配ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("修改-匹配钢筋图", null);
            if (draw == null) return;
            draw.Command(匹配Tool);
        }

        private void 匹配Tool(Editor t)
        {
            PromptEntitySResult result = null;

            // Marks 6 to 9 belong to the 立筋 category and apply to WallGrapPoint items. Lower marks
            // apply to WallGrap items.
            if (Property_Big > 5)
            {
                result = t.SelectEntityS("框选立筋<回车退出>",
                    h => h is WallGrapPoint);
            }
            else
            {
                result = t.SelectEntityS("框选水平筋<回车退出>", h => h is WallGrap);
            }
            if (result.Status != PromptStatus.OK) return;
            string p = 匹配S[Property_Big];
            if (p != "")
            {
                for (int i = 0; i < result.Value.Length; i++)
                {
                    var properInfos = Array.Find(result.Value[i].GetType().GetProperties(), q => Attribute.GetCustomAttribute(q, typeof(DisplayNameAttribute)) is DisplayNameAttribute d && d.DisplayName == p);
                    if (properInfos != null)
                    {
                        // Each target is rebuilt with Created only when it has a property shown
                        // under that name.
                        properInfos.SetValue(result.Value[i], Property_Value, null);
                        result.Value[i].Created();
                    }
                }
            }
            t.Draw();
        }

        int? Modify_SL = null;
        JB_2ZJ? Modify_ZJ = null;
        int? Modify_TSL = null;
        JB_2ZJ? Modify_TZJ = null;
        private void button5_Click(object sender, EventArgs e)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("修改-修改水平筋", null);
            if (draw == null) return;

            WallModifyForm form = new WallModifyForm();
            if (form.ShowDialog() != DialogResult.OK) return;
            // SL and ZJ come from static fields of the form, while TSL and TZJ come from the
            // instance. Nothing is done when both of the first two are null.
            Modify_SL = WallModifyForm.Modify_SL;
            Modify_ZJ = WallModifyForm.Modify_ZJ;
            Modify_TSL = form.Modify_TSL;
            Modify_TZJ = form.Modify_TZJ;

            if (Modify_SL == null && Modify_ZJ == null) return;
            draw.Command(Modify_Tool);
        }

        void Modify_Tool(Editor t)
        {
            PromptEntitySResult result = t.SelectEntityS("框选要修改的钢筋图<回车退出>",
                e => e is WallGrap);
            if (result.Status != PromptStatus.OK) return;
            // StartRecord and EndRecord group every change from one selection into a single undo
            // step.
            t.StartRecord();
            foreach (Entity ent in result.Value)
            {
                WallGrap Line = (WallGrap)ent;
                // The snapshot is taken before Modify runs. It is recorded only when Modify
                // reports a change, so unchanged items add no undo entry.
                var Revoke = new RevokeModify(Line);
                if (Line.Modify(
                    Modify_SL,
                    Modify_ZJ,
                    Modify_TSL,
                    Modify_TZJ
                    ))
                {

                    t.AddRecord(Revoke);
                    t.Created(Line);
                }
            }
            t.EndRecord();
            t.Draw();
        }

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.PropertyGrid propertyGrid1;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Button button2;
        private System.Windows.Forms.Button button3;
        private System.Windows.Forms.Button button4;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem 匹配ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 修改ToolStripMenuItem;
        private System.Windows.Forms.Button button5;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.propertyGrid1 = new System.Windows.Forms.PropertyGrid();
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.匹配ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.修改ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.button1 = new System.Windows.Forms.Button();
            this.button2 = new System.Windows.Forms.Button();
            this.button3 = new System.Windows.Forms.Button();
            this.button4 = new System.Windows.Forms.Button();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.button5 = new System.Windows.Forms.Button();
            this.contextMenuStrip1.SuspendLayout();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // propertyGrid1
            // 
            this.propertyGrid1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.propertyGrid1.CommandsVisibleIfAvailable = false;
            this.propertyGrid1.ContextMenuStrip = this.contextMenuStrip1;
            this.propertyGrid1.HelpVisible = false;
            this.propertyGrid1.Location = new System.Drawing.Point(0, 0);
            this.propertyGrid1.Name = "propertyGrid1";
            this.propertyGrid1.PropertySort = System.Windows.Forms.PropertySort.Categorized;
            this.propertyGrid1.Size = new System.Drawing.Size(303, 241);
            this.propertyGrid1.TabIndex = 4;
            this.propertyGrid1.ToolbarVisible = false;
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.匹配ToolStripMenuItem,
            this.修改ToolStripMenuItem});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            this.contextMenuStrip1.Size = new System.Drawing.Size(101, 48);
            this.contextMenuStrip1.Opening += new System.ComponentModel.CancelEventHandler(this.contextMenuStrip1_Opening);
            // 
            // 匹配ToolStripMenuItem
            // 
            this.匹配ToolStripMenuItem.Name = "匹配ToolStripMenuItem";
            this.匹配ToolStripMenuItem.Size = new System.Drawing.Size(100, 22);
            this.匹配ToolStripMenuItem.Text = "匹配";
            this.匹配ToolStripMenuItem.Click += new System.EventHandler(this.匹配ToolStripMenuItem_Click);
            // 
            // 修改ToolStripMenuItem
            // 
            this.修改ToolStripMenuItem.Name = "修改ToolStripMenuItem";
            this.修改ToolStripMenuItem.Size = new System.Drawing.Size(100, 22);
            this.修改ToolStripMenuItem.Text = "修改";
            // 
            // button1
            // 
            this.button1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.button1.Location = new System.Drawing.Point(3, 3);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(67, 25);
            this.button1.TabIndex = 5;
            this.button1.Text = "水平筋";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // button2
            // 
            this.button2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.button2.Location = new System.Drawing.Point(76, 3);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(67, 25);
            this.button2.TabIndex = 6;
            this.button2.Text = "画立筋";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Click += new System.EventHandler(this.button2_Click);
            // 
            // button3
            // 
            this.button3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.button3.Location = new System.Drawing.Point(149, 3);
            this.button3.Name = "button3";
            this.button3.Size = new System.Drawing.Size(67, 25);
            this.button3.TabIndex = 7;
            this.button3.Text = "删除水平筋";
            this.button3.UseVisualStyleBackColor = true;
            this.button3.Click += new System.EventHandler(this.button3_Click);
            // 
            // button4
            // 
            this.button4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.button4.Location = new System.Drawing.Point(222, 3);
            this.button4.Name = "button4";
            this.button4.Size = new System.Drawing.Size(69, 25);
            this.button4.TabIndex = 8;
            this.button4.Text = "墙筋采集";
            this.button4.UseVisualStyleBackColor = true;
            this.button4.Click += new System.EventHandler(this.button4_Click);
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 4;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.TableLayoutPanel1.Controls.Add(this.button1, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.button4, 3, 0);
            this.TableLayoutPanel1.Controls.Add(this.button2, 1, 0);
            this.TableLayoutPanel1.Controls.Add(this.button3, 2, 0);
            this.TableLayoutPanel1.Controls.Add(this.button5, 0, 1);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(3, 247);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 2;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(294, 63);
            this.TableLayoutPanel1.TabIndex = 9;
            // 
            // button5
            // 
            this.button5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.button5.Location = new System.Drawing.Point(3, 34);
            this.button5.Name = "button5";
            this.button5.Size = new System.Drawing.Size(67, 26);
            this.button5.TabIndex = 9;
            this.button5.Text = "改钢筋";
            this.button5.UseVisualStyleBackColor = true;
            this.button5.Click += new System.EventHandler(this.button5_Click);
            // 
            // WallGrapControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.propertyGrid1);
            this.Name = "WallGrapControl";
            this.Size = new System.Drawing.Size(303, 313);
            this.Load += new System.EventHandler(this.WallGrapControl_Load);
            this.contextMenuStrip1.ResumeLayout(false);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
