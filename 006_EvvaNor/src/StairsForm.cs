/*
 * Builds a stair quantity entry from dimensions typed in millimetres and adds it to a grid. The
 * user edits a name, count, height, rise, width, length and a "width/steps" text, and the two
 * Validating handlers keep the width and the "width/steps" text in step with each other. Clicking
 * Calculate parses all of them and converts each to metres. It then builds three formula strings
 * and hands them with the name and count to GridTemplate.DataToDataGridView for the grid held in
 * dgv.
 */
using DataTables;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace EvvaNor
{
    public class StairsForm : Form
    {
        /// <summary>
        /// Target grid for calculated rows; it is never set in this class, so the caller must
        /// assign it before Calculate is clicked.
        /// </summary>
        public DataGridView dgv;
        private IContainer components = null;
        internal PictureBox DiagramPicture;
        internal TextBox NameBox;
        internal TextBox CountBox;
        internal TextBox HeightBox;
        internal TextBox RiseBox;
        internal TextBox WidthBox;
        internal TextBox LengthBox;
        internal Button CalculateButton;
        internal Label UnitLabelC;
        internal Label UnitLabelA;
        internal Label UnitLabelB;
        internal TextBox ResultBox;

        public StairsForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Restores defaults on load; ResultBox's width part matches WidthBox, so the two stay in
        /// step from the start.
        /// </summary>
        private void StairsForm_Load(object sender, EventArgs e)
        {
            NameBox.Text = "TB1";
            CountBox.Text = "1";
            HeightBox.Text = "120";
            RiseBox.Text = "160";
            WidthBox.Text = "270";
            LengthBox.Text = "300";
            ResultBox.Text = "270/11";
        }
        /// <summary>
        /// 计算
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CalculateButton_Click(object sender, EventArgs e)
        {
            // Any unparsable box, including the step count after the '/', shows one shared message
            // and aborts before the grid is touched.
            double length, width, height, rise;
            int stepCount, count;
            try
            {
                length = double.Parse(LengthBox.Text);
                width = double.Parse(WidthBox.Text);
                height = double.Parse(HeightBox.Text);
                rise = double.Parse(RiseBox.Text);
                stepCount = int.Parse(DataGridViewHelper.TextSplit(ResultBox.Text, "/", 1));
                count = int.Parse(CountBox.Text);
            }
            catch (FormatException)
            {
                MessageBox.Show("请正确输入内容！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            // Hypotenuse of length and width in metres, rounded to 3 places: 300 and 270 give
            // √162900 ≈ 403.6, so 0.404.
            double slopeLength = Math.Round(Math.Sqrt(length * length + width * width) / 1000d, 3);

            // Each part is formula text in metres, not a computed number; with the defaults
            // slabText is about "(0.12*0.16)*4.444".
            string slabText = "(" + (height / 1000d) + "*" + (rise / 1000d) + ")*" + (slopeLength * stepCount);
            string stepText = "(" + (length / 1000d) + "*" + (height / 1000d) + "+" + Math.Round(length / 1000d * width / 1000d / 2d, 3) + ")*" + stepCount;
            string slopeText = Math.Round(slopeLength / (width / 1000d) * (rise / 1000d), 3) + "*" + (height / 1000d) + " ";
            string areaText = (height / 1000d) + "*" + (slopeLength * stepCount) + "*" + (rise / 1000d);
            string volumeText = Math.Round(length / 1000d * width / 1000d * height / 1000d, 3) + "*" + stepCount;
            string widthText = "(" + (width / 1000d) + "*" + stepCount + ")*" + (height / 1000d);

            // Parts are joined with '+' into three expression columns: slab+step+slope,
            // area+volume, and width.
            GridTemplate.DataToDataGridView(dgv, false, NameBox.Text, count,
                slabText + "+" + stepText + "+" + slopeText,
                areaText + "+" + volumeText,
                widthText, "");
            // Scrolls so the second-to-last row is the first one displayed.
            dgv.FirstDisplayedScrollingRowIndex = dgv.RowCount - 2;
        }

        private void ResultBox_Validating(object sender, CancelEventArgs e)
        {
            // Accepts an integer or decimal width, a '/', then an integer step count, e.g.
            // "270/11"; "270" alone is rejected.
            string pattern = @"^\d+(\.\d+)?/\d+$";
            if (!Regex.IsMatch(ResultBox.Text, pattern))
            {
                MessageBox.Show("请正确输入内容！", "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                // Cancelling keeps focus in ResultBox until the text matches.
                e.Cancel = true;
                return;
            }
            WidthBox.Text = DataGridViewHelper.TextSplit(ResultBox.Text, "/", 0);
        }

        private void WidthBox_Validating(object sender, CancelEventArgs e)
        {
            // Keeps the step count already in ResultBox and replaces only its width part; WidthBox
            // text is copied unchecked.
            ResultBox.Text = WidthBox.Text + "/" + DataGridViewHelper.TextSplit(ResultBox.Text, "/", 1);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and places every control and wires the Load, Click and both Validating handlers
        /// that drive the form.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(StairsForm));
            DiagramPicture = new PictureBox();
            NameBox = new TextBox();
            CountBox = new TextBox();
            HeightBox = new TextBox();
            RiseBox = new TextBox();
            WidthBox = new TextBox();
            LengthBox = new TextBox();
            CalculateButton = new Button();
            UnitLabelC = new Label();
            UnitLabelA = new Label();
            UnitLabelB = new Label();
            ResultBox = new TextBox();
            ((ISupportInitialize)DiagramPicture).BeginInit();
            SuspendLayout();
            // 
            // DiagramPicture
            // 
            DiagramPicture.Image = (Image)resources.GetObject("DiagramPicture.Image");
            DiagramPicture.Location = new Point(18, 17);
            DiagramPicture.Margin = new Padding(4);
            DiagramPicture.Name = "DiagramPicture";
            DiagramPicture.Size = new Size(537, 387);
            DiagramPicture.SizeMode = PictureBoxSizeMode.StretchImage;
            DiagramPicture.TabIndex = 1;
            DiagramPicture.TabStop = false;
            // 
            // NameBox
            // 
            NameBox.Font = new Font("宋体", 10.5f, FontStyle.Regular, GraphicsUnit.Point, 134);
            NameBox.ForeColor = Color.Red;
            NameBox.Location = new Point(64, 427);
            NameBox.Margin = new Padding(4);
            NameBox.Name = "NameBox";
            NameBox.Size = new Size(72, 27);
            NameBox.TabIndex = 35;
            NameBox.TextAlign = HorizontalAlignment.Center;
            // 
            // CountBox
            // 
            CountBox.Font = new Font("宋体", 10.5f, FontStyle.Regular, GraphicsUnit.Point, 134);
            CountBox.ForeColor = Color.Red;
            CountBox.Location = new Point(188, 427);
            CountBox.Margin = new Padding(4);
            CountBox.Name = "CountBox";
            CountBox.Size = new Size(72, 27);
            CountBox.TabIndex = 36;
            CountBox.TextAlign = HorizontalAlignment.Center;
            // 
            // HeightBox
            // 
            HeightBox.Font = new Font("宋体", 10.5f, FontStyle.Regular, GraphicsUnit.Point, 134);
            HeightBox.ForeColor = Color.Red;
            HeightBox.Location = new Point(312, 427);
            HeightBox.Margin = new Padding(4);
            HeightBox.Name = "HeightBox";
            HeightBox.Size = new Size(72, 27);
            HeightBox.TabIndex = 37;
            HeightBox.TextAlign = HorizontalAlignment.Center;
            // 
            // RiseBox
            // 
            RiseBox.BackColor = Color.White;
            RiseBox.BorderStyle = BorderStyle.None;
            RiseBox.Font = new Font("宋体", 10.5f, FontStyle.Regular, GraphicsUnit.Point, 134);
            RiseBox.ForeColor = Color.Red;
            RiseBox.Location = new Point(271, 255);
            RiseBox.Margin = new Padding(4);
            RiseBox.Name = "RiseBox";
            RiseBox.Size = new Size(53, 20);
            RiseBox.TabIndex = 38;
            RiseBox.Text = "160";
            RiseBox.TextAlign = HorizontalAlignment.Center;
            // 
            // WidthBox
            // 
            WidthBox.BackColor = Color.White;
            WidthBox.BorderStyle = BorderStyle.None;
            WidthBox.Font = new Font("宋体", 10.5f, FontStyle.Regular, GraphicsUnit.Point, 134);
            WidthBox.ForeColor = Color.Red;
            WidthBox.Location = new Point(271, 113);
            WidthBox.Margin = new Padding(4);
            WidthBox.Name = "WidthBox";
            WidthBox.Size = new Size(59, 20);
            WidthBox.TabIndex = 39;
            WidthBox.Text = "270";
            WidthBox.TextAlign = HorizontalAlignment.Center;
            WidthBox.Validating += new CancelEventHandler(WidthBox_Validating);
            // 
            // LengthBox
            // 
            LengthBox.BackColor = Color.White;
            LengthBox.BorderStyle = BorderStyle.None;
            LengthBox.Font = new Font("宋体", 10.5f, FontStyle.Regular, GraphicsUnit.Point, 134);
            LengthBox.ForeColor = Color.Red;
            LengthBox.Location = new Point(197, 160);
            LengthBox.Margin = new Padding(4);
            LengthBox.Name = "LengthBox";
            LengthBox.Size = new Size(53, 20);
            LengthBox.TabIndex = 40;
            LengthBox.Text = "300";
            LengthBox.TextAlign = HorizontalAlignment.Center;
            // 
            // CalculateButton
            // 
            CalculateButton.Font = new Font("宋体", 10.5f, FontStyle.Regular, GraphicsUnit.Point, 134);
            CalculateButton.ForeColor = Color.Blue;
            CalculateButton.Location = new Point(408, 425);
            CalculateButton.Margin = new Padding(4);
            CalculateButton.Name = "CalculateButton";
            CalculateButton.Size = new Size(125, 33);
            CalculateButton.TabIndex = 41;
            CalculateButton.Text = "计算";
            CalculateButton.UseVisualStyleBackColor = true;
            CalculateButton.Click += new EventHandler(CalculateButton_Click);
            // 
            // UnitLabelC
            // 
            UnitLabelC.AutoSize = true;
            UnitLabelC.ForeColor = Color.Blue;
            UnitLabelC.Location = new Point(269, 432);
            UnitLabelC.Margin = new Padding(4, 0, 4, 0);
            UnitLabelC.Name = "UnitLabelC";
            UnitLabelC.Size = new Size(37, 15);
            UnitLabelC.TabIndex = 44;
            UnitLabelC.Text = "高度";
            // 
            // UnitLabelA
            // 
            UnitLabelA.AutoSize = true;
            UnitLabelA.ForeColor = Color.Blue;
            UnitLabelA.Location = new Point(145, 432);
            UnitLabelA.Margin = new Padding(4, 0, 4, 0);
            UnitLabelA.Name = "UnitLabelA";
            UnitLabelA.Size = new Size(37, 15);
            UnitLabelA.TabIndex = 43;
            UnitLabelA.Text = "数量";
            // 
            // UnitLabelB
            // 
            UnitLabelB.AutoSize = true;
            UnitLabelB.ForeColor = Color.Blue;
            UnitLabelB.Location = new Point(21, 432);
            UnitLabelB.Margin = new Padding(4, 0, 4, 0);
            UnitLabelB.Name = "UnitLabelB";
            UnitLabelB.Size = new Size(37, 15);
            UnitLabelB.TabIndex = 42;
            UnitLabelB.Text = "名称";
            // 
            // ResultBox
            // 
            ResultBox.BorderStyle = BorderStyle.None;
            ResultBox.Font = new Font("宋体", 12f, FontStyle.Regular, GraphicsUnit.Point, 134);
            ResultBox.ForeColor = Color.Red;
            ResultBox.Location = new Point(241, 378);
            ResultBox.Margin = new Padding(4);
            ResultBox.Name = "ResultBox";
            ResultBox.Size = new Size(99, 23);
            ResultBox.TabIndex = 48;
            ResultBox.Text = "270/11";
            ResultBox.TextAlign = HorizontalAlignment.Center;
            ResultBox.Validating += new CancelEventHandler(ResultBox_Validating);
            // 
            // StairsForm
            // 
            AutoScaleDimensions = new SizeF(8f, 15f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(580, 475);
            Controls.Add(ResultBox);
            Controls.Add(NameBox);
            Controls.Add(CountBox);
            Controls.Add(HeightBox);
            Controls.Add(RiseBox);
            Controls.Add(WidthBox);
            Controls.Add(LengthBox);
            Controls.Add(CalculateButton);
            Controls.Add(UnitLabelC);
            Controls.Add(UnitLabelA);
            Controls.Add(UnitLabelB);
            Controls.Add(DiagramPicture);
            Icon = (Icon)resources.GetObject("$this.Icon");
            Margin = new Padding(4);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "StairsForm";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "楼梯计算";
            TopMost = true;
            Load += new EventHandler(StairsForm_Load);
            ((ISupportInitialize)DiagramPicture).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
