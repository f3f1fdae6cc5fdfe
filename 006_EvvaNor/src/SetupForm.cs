/*
 * A settings dialog that copies values from the shared DataTables.MB_Setup object into its text
 * boxes and check boxes on Load, and writes them back on FormClosing. After writing them back, it
 * serializes MB_Setup to XML under the application's startup path. Toggling chk_SysTime updates
 * Xstysj at once, shows or hides two columns of dgv1 and recomputes PWidth from the visible column
 * widths. The isLoaded flag makes that handler ignore check changes until Load has filled every
 * control.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace EvvaNor
{
    public partial class SetupForm : Form
    {
        public DataGridView dgv1;
        /// <summary>
        /// Stays false until SetupForm_Load finishes. Setting chk_SysTime.Checked during Load
        /// raises CheckedChanged, and this flag keeps the handler from acting on a half-filled
        /// form.
        /// </summary>
        private bool isLoaded;
        private IContainer components = null;
        private CheckBox chk_BBHD;
        private CheckBox chk_Myybt;
        private CheckBox chk_Mwsj;
        private Label lbl_BT;
        private Label lbl_YM;
        private TextBox txt_yj;
        private TextBox txt_BT;
        private TextBox txt_YMZ;
        private Label lbl_yj;
        private TextBox txt_YMW;
        private TextBox txt_YMX;
        private TextBox txt_YMY;
        private Label lbl_YMW;
        private Label lbl_YMX;
        private Label lbl_YMY;
        private CheckBox chk_Export;
        private CheckBox chk_MHX;
        private CheckBox chk_SysTime;

        public SetupForm()
        {
            InitializeComponent();
        }

        #region 常规设置
        private void SetupForm_Load(object sender, EventArgs e)
        {
            txt_yj.Text = DataTables.MB_Setup.Lb_yj;
            chk_BBHD.Checked = DataTables.MB_Setup.Spjz;
            txt_BT.Text = DataTables.MB_Setup.Lb_bt;
            chk_Export.Checked = DataTables.MB_Setup.Hxdy;
            chk_SysTime.Checked = DataTables.MB_Setup.Xstysj;
            // The pairings are txt_YMW with Lb_ymxbj, txt_YMX with Lb_ymzbj, txt_YMY with Lb_ymybj
            // and txt_YMZ with Lb_ymsbj. FormClosing uses the same pairings, so changing one side
            // means changing the other.
            txt_YMW.Text = Convert.ToString(DataTables.MB_Setup.Lb_ymxbj);
            txt_YMX.Text = Convert.ToString(DataTables.MB_Setup.Lb_ymzbj);
            txt_YMY.Text = Convert.ToString(DataTables.MB_Setup.Lb_ymybj);
            txt_YMZ.Text = Convert.ToString(DataTables.MB_Setup.Lb_ymsbj);
            chk_Mwsj.Checked = DataTables.MB_Setup.Dysj;
            chk_Myybt.Checked = DataTables.MB_Setup.Myybt;
            chk_MHX.Checked = DataTables.MB_Setup.Hbxtbh;

            // Set last, so every assignment above is treated as an initial value rather than a
            // user edit.
            isLoaded = true;
        }
        /// <summary>
        /// Wired to chk_SysTime.CheckedChanged in InitializeComponent, not to a grid event.
        /// </summary>
        private void dgv1_CellValueChanged(object sender, EventArgs e)
        {
            if (!isLoaded) { return; }

            DataTables.MB_Setup.Xstysj = chk_SysTime.Checked;

            dgv1.Columns["Column_5"].Visible =
            dgv1.Columns["Column_6"].Visible = DataTables.MB_Setup.Xstysj;
            // Reset before summing, so the total covers only visible columns. For example, widths
            // 100, 80 and 60 with the 60 column hidden give 180.
            DataTables.MB_Setup.PWidth = 0;
            for (int i = 0; i < dgv1.ColumnCount; i++)
            {
                if (dgv1.Columns[i].Visible) { DataTables.MB_Setup.PWidth += dgv1.Columns[i].Width; }
            }
        }

        private void SetupForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Any close writes the controls back into MB_Setup; this handler has no discard path.
            DataTables.MB_Setup.Lb_yj = this.txt_yj.Text;
            DataTables.MB_Setup.Spjz = chk_BBHD.Checked;
            DataTables.MB_Setup.Lb_bt = this.txt_BT.Text;
            DataTables.MB_Setup.Hxdy = chk_Export.Checked;
            DataTables.MB_Setup.Xstysj = chk_SysTime.Checked;
            // Empty or non-numeric margin text keeps the previously stored value.
            int margin;
            if (int.TryParse(txt_YMW.Text, out margin)) { DataTables.MB_Setup.Lb_ymxbj = margin; }
            if (int.TryParse(txt_YMX.Text, out margin)) { DataTables.MB_Setup.Lb_ymzbj = margin; }
            if (int.TryParse(txt_YMY.Text, out margin)) { DataTables.MB_Setup.Lb_ymybj = margin; }
            if (int.TryParse(txt_YMZ.Text, out margin)) { DataTables.MB_Setup.Lb_ymsbj = margin; }
            DataTables.MB_Setup.Dysj = chk_Mwsj.Checked;
            DataTables.MB_Setup.Myybt = chk_Myybt.Checked;
            DataTables.MB_Setup.Hbxtbh = chk_MHX.Checked;
            // Runs after every field is assigned, so the file holds the final values.
            DataTables.MB_Setup.XmlSerialize(Application.StartupPath + Global.SysConfig.Path_RPConfig);
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and places all controls between SuspendLayout and ResumeLayout, then hooks Load
        /// and FormClosing, which drive the read and write of settings.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(SetupForm));
            this.chk_BBHD = new CheckBox();
            this.chk_Myybt = new CheckBox();
            this.chk_Mwsj = new CheckBox();
            this.lbl_BT = new Label();
            this.lbl_YM = new Label();
            this.txt_yj = new TextBox();
            this.txt_BT = new TextBox();
            this.txt_YMZ = new TextBox();
            this.lbl_yj = new Label();
            this.txt_YMW = new TextBox();
            this.txt_YMX = new TextBox();
            this.txt_YMY = new TextBox();
            this.lbl_YMW = new Label();
            this.lbl_YMX = new Label();
            this.lbl_YMY = new Label();
            this.chk_Export = new CheckBox();
            this.chk_MHX = new CheckBox();
            this.chk_SysTime = new CheckBox();
            this.SuspendLayout();
            // 
            // chk_BBHD
            // 
            this.chk_BBHD.AutoSize = true;
            this.chk_BBHD.Location = new Point(84, 174);
            this.chk_BBHD.Margin = new Padding(4);
            this.chk_BBHD.Name = "chk_BBHD";
            this.chk_BBHD.Size = new Size(89, 19);
            this.chk_BBHD.TabIndex = 6;
            this.chk_BBHD.Text = "";
            this.chk_BBHD.UseVisualStyleBackColor = true;
            // 
            // chk_Myybt
            // 
            this.chk_Myybt.AutoSize = true;
            this.chk_Myybt.Location = new Point(84, 212);
            this.chk_Myybt.Margin = new Padding(4);
            this.chk_Myybt.Name = "chk_Myybt";
            this.chk_Myybt.Size = new Size(89, 19);
            this.chk_Myybt.TabIndex = 7;
            this.chk_Myybt.Text = "";
            this.chk_Myybt.UseVisualStyleBackColor = true;
            // 
            // chk_Mwsj
            // 
            this.chk_Mwsj.AutoSize = true;
            this.chk_Mwsj.Location = new Point(181, 212);
            this.chk_Mwsj.Margin = new Padding(4);
            this.chk_Mwsj.Name = "chk_Mwsj";
            this.chk_Mwsj.Size = new Size(89, 19);
            this.chk_Mwsj.TabIndex = 8;
            this.chk_Mwsj.Text = "";
            this.chk_Mwsj.UseVisualStyleBackColor = true;
            // 
            // lbl_BT
            // 
            this.lbl_BT.AutoSize = true;
            this.lbl_BT.Location = new Point(39, 39);
            this.lbl_BT.Margin = new Padding(4, 0, 4, 0);
            this.lbl_BT.Name = "lbl_BT";
            this.lbl_BT.Size = new Size(67, 15);
            this.lbl_BT.TabIndex = 73;
            this.lbl_BT.Text = "";
            // 
            // lbl_YM
            // 
            this.lbl_YM.AutoSize = true;
            this.lbl_YM.Location = new Point(39, 129);
            this.lbl_YM.Margin = new Padding(4, 0, 4, 0);
            this.lbl_YM.Name = "lbl_YM";
            this.lbl_YM.Size = new Size(90, 15);
            this.lbl_YM.TabIndex = 79;
            this.lbl_YM.Text = "";
            // 
            // txt_yj
            // 
            this.txt_yj.Location = new Point(114, 81);
            this.txt_yj.Margin = new Padding(4);
            this.txt_yj.Name = "txt_yj";
            this.txt_yj.Size = new Size(303, 25);
            this.txt_yj.TabIndex = 1;
            this.txt_yj.TextAlign = HorizontalAlignment.Center;
            // 
            // txt_BT
            // 
            this.txt_BT.Location = new Point(114, 36);
            this.txt_BT.Margin = new Padding(4);
            this.txt_BT.Name = "txt_BT";
            this.txt_BT.Size = new Size(303, 25);
            this.txt_BT.TabIndex = 0;
            this.txt_BT.TextAlign = HorizontalAlignment.Center;
            // 
            // txt_YMZ
            // 
            this.txt_YMZ.Location = new Point(135, 124);
            this.txt_YMZ.Margin = new Padding(4);
            this.txt_YMZ.Name = "txt_YMZ";
            this.txt_YMZ.Size = new Size(38, 25);
            this.txt_YMZ.TabIndex = 2;
            this.txt_YMZ.Text = "";
            this.txt_YMZ.TextAlign = HorizontalAlignment.Center;
            // 
            // lbl_yj
            // 
            this.lbl_yj.AutoSize = true;
            this.lbl_yj.Location = new Point(39, 84);
            this.lbl_yj.Margin = new Padding(4, 0, 4, 0);
            this.lbl_yj.Name = "lbl_yj";
            this.lbl_yj.Size = new Size(67, 15);
            this.lbl_yj.TabIndex = 74;
            this.lbl_yj.Text = "";
            // 
            // txt_YMW
            // 
            this.txt_YMW.Location = new Point(216, 124);
            this.txt_YMW.Margin = new Padding(4);
            this.txt_YMW.Name = "txt_YMW";
            this.txt_YMW.Size = new Size(38, 25);
            this.txt_YMW.TabIndex = 3;
            this.txt_YMW.Text = "";
            this.txt_YMW.TextAlign = HorizontalAlignment.Center;
            // 
            // txt_YMX
            // 
            this.txt_YMX.Location = new Point(298, 124);
            this.txt_YMX.Margin = new Padding(4);
            this.txt_YMX.Name = "txt_YMX";
            this.txt_YMX.Size = new Size(38, 25);
            this.txt_YMX.TabIndex = 4;
            this.txt_YMX.Text = "";
            this.txt_YMX.TextAlign = HorizontalAlignment.Center;
            // 
            // txt_YMY
            // 
            this.txt_YMY.Location = new Point(379, 124);
            this.txt_YMY.Margin = new Padding(4);
            this.txt_YMY.Name = "txt_YMY";
            this.txt_YMY.Size = new Size(38, 25);
            this.txt_YMY.TabIndex = 5;
            this.txt_YMY.Text = "";
            this.txt_YMY.TextAlign = HorizontalAlignment.Center;
            // 
            // lbl_YMW
            // 
            this.lbl_YMW.AutoSize = true;
            this.lbl_YMW.Location = new Point(188, 129);
            this.lbl_YMW.Margin = new Padding(4, 0, 4, 0);
            this.lbl_YMW.Name = "lbl_YMW";
            this.lbl_YMW.Size = new Size(22, 15);
            this.lbl_YMW.TabIndex = 86;
            this.lbl_YMW.Text = "";
            // 
            // lbl_YMX
            // 
            this.lbl_YMX.AutoSize = true;
            this.lbl_YMX.Location = new Point(270, 129);
            this.lbl_YMX.Margin = new Padding(4, 0, 4, 0);
            this.lbl_YMX.Name = "lbl_YMX";
            this.lbl_YMX.Size = new Size(22, 15);
            this.lbl_YMX.TabIndex = 87;
            this.lbl_YMX.Text = "";
            // 
            // lbl_YMY
            // 
            this.lbl_YMY.AutoSize = true;
            this.lbl_YMY.Location = new Point(352, 129);
            this.lbl_YMY.Margin = new Padding(4, 0, 4, 0);
            this.lbl_YMY.Name = "lbl_YMY";
            this.lbl_YMY.Size = new Size(22, 15);
            this.lbl_YMY.TabIndex = 88;
            this.lbl_YMY.Text = "";
            // 
            // chk_Export
            // 
            this.chk_Export.AutoSize = true;
            this.chk_Export.Location = new Point(181, 174);
            this.chk_Export.Margin = new Padding(4);
            this.chk_Export.Name = "chk_Export";
            this.chk_Export.Size = new Size(89, 19);
            this.chk_Export.TabIndex = 89;
            this.chk_Export.Text = "";
            this.chk_Export.UseVisualStyleBackColor = true;
            this.chk_Export.CheckedChanged += new EventHandler(this.chk_Export_CheckedChanged);
            // 
            // chk_MHX
            // 
            this.chk_MHX.AutoSize = true;
            this.chk_MHX.Location = new Point(276, 212);
            this.chk_MHX.Margin = new Padding(4);
            this.chk_MHX.Name = "chk_MHX";
            this.chk_MHX.Size = new Size(119, 19);
            this.chk_MHX.TabIndex = 91;
            this.chk_MHX.Text = "";
            this.chk_MHX.UseVisualStyleBackColor = true;
            // 
            // chk_SysTime
            // 
            this.chk_SysTime.AutoSize = true;
            this.chk_SysTime.Location = new Point(278, 174);
            this.chk_SysTime.Margin = new Padding(4);
            this.chk_SysTime.Name = "chk_SysTime";
            this.chk_SysTime.Size = new Size(119, 19);
            this.chk_SysTime.TabIndex = 92;
            this.chk_SysTime.Text = "";
            this.chk_SysTime.UseVisualStyleBackColor = true;
            this.chk_SysTime.CheckedChanged += new EventHandler(this.dgv1_CellValueChanged);
            // 
            // SetupForm
            // 
            this.AutoScaleDimensions = new SizeF(8F, 15F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(470, 275);
            this.Controls.Add(this.chk_SysTime);
            this.Controls.Add(this.chk_MHX);
            this.Controls.Add(this.chk_Export);
            this.Controls.Add(this.lbl_YMY);
            this.Controls.Add(this.lbl_YMX);
            this.Controls.Add(this.lbl_YMW);
            this.Controls.Add(this.txt_YMY);
            this.Controls.Add(this.txt_YMX);
            this.Controls.Add(this.txt_YMW);
            this.Controls.Add(this.chk_BBHD);
            this.Controls.Add(this.chk_Myybt);
            this.Controls.Add(this.chk_Mwsj);
            this.Controls.Add(this.lbl_BT);
            this.Controls.Add(this.lbl_YM);
            this.Controls.Add(this.txt_yj);
            this.Controls.Add(this.txt_BT);
            this.Controls.Add(this.txt_YMZ);
            this.Controls.Add(this.lbl_yj);
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SetupForm";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "";
            this.FormClosing += new FormClosingEventHandler(this.SetupForm_FormClosing);
            this.Load += new EventHandler(this.SetupForm_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
