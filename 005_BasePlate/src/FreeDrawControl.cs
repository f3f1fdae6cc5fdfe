/*
 * Hosts a property grid bound to one FreeDrawSetup object and three buttons, each of which starts
 * a drawing command. Each button handler asks SnowAttribute.Command for a SnowDraw by command name
 * and stops if none comes back. It then checks the setup, copies its values into the static fields
 * of one drawing tool class and hands that tool's Draw method to snow.Command. The shared Setup
 * instance is the only state: GetHao reads and advances its bar number, and every tool gets GetHao
 * as its numbering callback, so numbering carries on from one command to the next.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Snow;
using Grand;

namespace BasePlate
{
    public partial class FreeDrawControl : UserControl
    {
        /// <summary>
        /// Settings object shown in the grid; every handler reads it, and GetHao writes the
        /// advanced number back into it.
        /// </summary>
        private FreeDrawSetup Setup;
        public FreeDrawControl()
        {
            InitializeComponent();
            Setup = new FreeDrawSetup();
        }

        /// <summary>
        /// 刚载入的时候设置选中状态
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FreeDrawControl_Load(object sender, EventArgs e)
        {
            // Binds the grid to Setup so that user edits go straight into the object the handlers
            // read.
            propertyGrid1.SelectedObject = this.Setup;
            propertyGrid1.Location = new Point(0, 0);
            propertyGrid1.Width = this.Width;
            TableLayoutPanel1.Width = this.Width;
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            // Keeps the grid and the button row as wide as the control whenever it resizes.
            propertyGrid1.Width = this.Width;
            TableLayoutPanel1.Width = this.Width;
            base.OnSizeChanged(e);
        }
        /// <summary>
        /// 确定按钮
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OK_Button_Click(object sender, EventArgs e)
        {
            var snow = (SnowDraw)SnowAttribute.Command("钢筋放样",null);
            if (snow == null) return;

            // JeTouType is cast to JointType; Kpp returns true for the three checked joint types
            // when JeTouLong evaluates below 50, and the command is then abandoned.
            JointType jt = (JointType)this.Setup.JeTouType;
            if (Kpp(jt)) return;//不能检查


            DrawSteelLineTool.JBZJ = new SL_2JB_2ZJ_JJ(this.Setup.JJB);
            // The settings are rejected only when SL is below 1 and JJ is also below 50; if either
            // value is in range, the command goes on.
            if (DrawSteelLineTool.JBZJ.SL < 1 && DrawSteelLineTool.JBZJ.JJ < 50)
            {
                MessageBox.Show("【JJ=](]cgngmgf\"g&#s&#sコ⫗讉\"鯦^ꦹ옹ힹݹ饹royal/???????\u0003\0\0\0\b ","铈");
                return;
            }
            // GetBaohu writes both values by reference straight into the tool's static fields.
            this.Setup.GetBaohu(ref DrawSteelLineTool.SBao, ref DrawSteelLineTool.EBao);

            DrawSteelLineTool.LEnd = this.Setup.LWG;
            DrawSteelLineTool.REnd = this.Setup.RWG;
            // Math.Abs keeps a negative QBL from reaching the unsigned QiBu.
            DrawSteelLineTool.QiBu = (uint)Math.Abs(this.Setup.QBL);

            DrawSteelLineTool.JType = jt;
            DrawSteelLineTool.JText = this.Setup.JeTouLong;
            DrawSteelLineTool.YanCai = this.Setup.YuanCan;

            // The tool gets GetHao as a callback, so each call during the command uses up one
            // number from Setup.BHao.
            DrawSteelLineTool.GetHao = this.GetHao;

            // Draw is handed to the command only after every static field has been set.
            snow.Command(DrawSteelLineTool.Draw);
        }
        /// <summary>
        /// 生成钢筋的编号
        /// </summary>
        /// <returns></returns>
        public string GetHao()
        {
            string tHao = this.Setup.BHao;//主筋编号
            string Hao0 = tHao;
            // An empty or blank number gives an empty result and leaves Setup unchanged.
            if (string.IsNullOrWhiteSpace(tHao)) return "";
            //如果找到了编号就替换
            string Reg = @"\Ⓑ(?<num>[\d]+)(?!\d)";
            // The pattern finds Ⓑ followed by digits that are not followed by another digit, and
            // only the first match is used. Example: BHao "Ⓑ3a" returns "3a" and, if
            // Grand.Text.Val reads "3" as 3, stores "Ⓑ4a" for the next call.
            if (System.Text.RegularExpressions.Regex.IsMatch(tHao, Reg))
            {
                System.Text.RegularExpressions.Match match = System.Text.RegularExpressions.Regex.Match(tHao, Reg);
                string num = match.Groups["num"].Value;//取出编号的数值
                Hao0 = new System.Text.RegularExpressions.Regex(Reg).Replace(tHao, num, 1);

                int i = (int)Grand.Text.Val(num) + 1; //组成后面的编号
                tHao = new System.Text.RegularExpressions.Regex(Reg).Replace(tHao, "Ⓑ" + i, 1);
                this.Setup.BHao = tHao;
                //在界面中才会显示更改的编号
                this.propertyGrid1.SelectedObject = this.Setup;
            }
            // Without a Ⓑ marker the text is returned trimmed and BHao stays as it is, so each
            // call returns the same number.
            return Hao0.Trim();
        }

        /// <summary>
        /// 接头长度小于50时返回true
        /// </summary>
        /// <param name="jt"></param>
        /// <returns></returns>
        private bool Kpp(JointType jt)
        {
            // Only Daje, Danmian and Shuangmian go on to the length check; any other joint type is
            // accepted.
            switch (jt)
            {
                case JointType.Daje:
                    break;
                case JointType.Danmian:
                    break;
                case JointType.Shuangmian:
                    break;
                default:
                    return false;
            }


            string str = this.Setup.JeTouLong;
            if(!string.IsNullOrWhiteSpace(str))
            {

                // JeTouLong is evaluated as an expression by Grand.Exp.Eval; a blank string skips
                // the check and is accepted.
                double val = Grand.Exp.Eval(str, false, "HPB", 10);

                if (val < 50)
                    return true;
            }
            return false;
        }

        private void propertyGrid1_Click(object sender, EventArgs e)
        {
            
        }

        private void button1_Click(object sender, EventArgs e)
        {
            var snow = (SnowDraw)SnowAttribute.Command("局部放样", null);
            if (snow == null) return;
            
            // This command checks only JJ against 50, with no SL test and no Kpp joint check.
            DrawSpecialLineTool.JBZJ = new JB_2ZJ_JJ(this.Setup.JJB);
            if (DrawSpecialLineTool.JBZJ.JJ < 50)
            {
                MessageBox.Show("箍筋间距", "方钢筋");
                return;
            }
            DrawSpecialLineTool.LEnd = this.Setup.LWG;
            DrawSpecialLineTool.REnd = this.Setup.RWG;
            DrawSpecialLineTool.QiBu = (uint)Math.Abs(this.Setup.QBL);
            
            DrawSpecialLineTool.ShenRu = this.Setup.InSeat;
            DrawSpecialLineTool.GetHao = this.GetHao;

            snow.Command(DrawSpecialLineTool.Draw);
        }

        private void button2_Click(object sender, EventArgs e)
        {
            var snow = (SnowDraw)SnowAttribute.Command("划线转钢筋", null);
            if (snow == null) return;

            // Same joint check as the OK button; the joint settings reach LineToSteelLineTool
            // through SetValue rather than through separate fields.
            JointType jt = (JointType)this.Setup.JeTouType;
            if (Kpp(jt)) return;//不能检查

            LineToSteelLineTool.SetValue(jt, this.Setup.JeTouLong, this.Setup.YuanCan);
            LineToSteelLineTool.LEnd = this.Setup.LWG;
            LineToSteelLineTool.REnd = this.Setup.RWG;

            // Bar data here comes from JB_ZJ, a different type from the other two commands, and no
            // spacing check is made.
            LineToSteelLineTool.JBZJ = new JB_ZJ(this.Setup.JJB);
            this.Setup.GetBaohu(ref LineToSteelLineTool.BF1, ref LineToSteelLineTool.BF2);
            LineToSteelLineTool.GetHao = this.GetHao;
            snow.Command(LineToSteelLineTool.Draw);
        }
    }
}
