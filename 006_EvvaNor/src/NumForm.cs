/*
 * Shows a grid on a fixed-size form with one export button. Clicking the button writes the grid's
 * contents to a spreadsheet file in a folder under the application's startup directory. The file
 * name and title come from the current time, and all labels, fonts and paths are looked up from
 * the string table by number.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using DataTables;


namespace EvvaNor
{
    public partial class NumForm : Form
    {
        private System.ComponentModel.IContainer components = null;
        private TongYongBiao dataTongYongBiao;
        private Button buttonExport;

        public NumForm()
        {
            InitializeComponent();
        }
        public DataTable Records = new DataTable();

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
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle4 = new DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NumForm));
            this.buttonExport = new Button();
            this.dataTongYongBiao = new TongYongBiao();
            ((System.ComponentModel.ISupportInitialize)(this.dataTongYongBiao)).BeginInit();
            this.SuspendLayout();
            // 
            // buttonExport
            // 
            this.buttonExport.Location = new Point(75, 7);
            this.buttonExport.Name = StringTable.StringTable.f1E52Jtgp3(828);
            this.buttonExport.Size = new Size(100, 35);
            this.buttonExport.TabIndex = 1;
            this.buttonExport.Text = StringTable.StringTable.f1E52Jtgp3(846);
            this.buttonExport.UseVisualStyleBackColor = true;
            this.buttonExport.Click += new EventHandler(this.buttonExport_Click);
            // 
            // dataTongYongBiao
            // 
            dataGridViewCellStyle1.BackColor = Color.FromArgb(237, 255, 240);
            this.dataTongYongBiao.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
            this.dataTongYongBiao.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.dataTongYongBiao.BackgroundColor = SystemColors.Window;
            dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle2.BackColor = SystemColors.Control;
            dataGridViewCellStyle2.Font = new Font(StringTable.StringTable.f1E52Jtgp3(864), 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            dataGridViewCellStyle2.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle2.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = DataGridViewTriState.True;
            this.dataTongYongBiao.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle2;
            this.dataTongYongBiao.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle3.BackColor = SystemColors.Window;
            dataGridViewCellStyle3.Font = new Font(StringTable.StringTable.f1E52Jtgp3(872), 10.5F);
            dataGridViewCellStyle3.ForeColor = SystemColors.ControlText;
            dataGridViewCellStyle3.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = DataGridViewTriState.True;
            this.dataTongYongBiao.DefaultCellStyle = dataGridViewCellStyle3;
            this.dataTongYongBiao.ImeMode = ImeMode.NoControl;
            this.dataTongYongBiao.Location = new Point(21, 48);
            this.dataTongYongBiao.Name = StringTable.StringTable.f1E52Jtgp3(880);
            dataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle4.BackColor = SystemColors.Control;
            dataGridViewCellStyle4.Font = new Font(StringTable.StringTable.f1E52Jtgp3(892), 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(134)));
            dataGridViewCellStyle4.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = DataGridViewTriState.True;
            this.dataTongYongBiao.RowHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dataTongYongBiao.RowTemplate.DefaultCellStyle.SelectionForeColor = Color.Black;
            this.dataTongYongBiao.RowTemplate.Height = 27;
            this.dataTongYongBiao.Size = new Size(788, 426);
            this.dataTongYongBiao.TabIndex = 0;
            // 
            // NumForm
            // 
            this.AutoScaleDimensions = new SizeF(8F, 15F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(835, 497);
            this.Controls.Add(this.buttonExport);
            this.Controls.Add(this.dataTongYongBiao);
            this.Icon = ((Icon)(resources.GetObject(StringTable.StringTable.f1E52Jtgp3(900))));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.StringTable.f1E52Jtgp3(924);
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = StringTable.StringTable.f1E52Jtgp3(942);
            this.Load += new EventHandler(this.NumForm_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dataTongYongBiao)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Builds the target folder, file name and title, then hands the grid to ExcelHelp for
        /// writing.
        /// </summary>
        private void buttonExport_Click(object n, EventArgs o)
        {
            ExcelHelp excel = new ExcelHelp();

            string folder = Application.StartupPath + StringTable.StringTable.f1E52Jtgp3(1088);
            // The folder must exist before the export writes into it.
            if (!Directory.Exists(folder))
            {
                Directory.CreateDirectory(folder);
            }

            // The name embeds the current time in a table-supplied format, so exports get distinct
            // names unless the formatted time repeats.
            string fileName = folder + StringTable.StringTable.f1E52Jtgp3(1110) + DateTime.Now.ToString(StringTable.StringTable.f1E52Jtgp3(1120)) + StringTable.StringTable.f1E52Jtgp3(1150);
            string title = StringTable.StringTable.f1E52Jtgp3(1162) + DateTime.Now.ToString(StringTable.StringTable.f1E52Jtgp3(1172));

            // The grid control itself is passed, so the file reflects what the grid currently
            // shows.
            excel.DataGridViewToExcel(fileName, dataTongYongBiao, StringTable.StringTable.f1E52Jtgp3(1200), title, "", StringTable.StringTable.f1E52Jtgp3(1220), "", true);
        }
    }

}
