/*
 * Window that fills itself with a SnowDraw control and paints a PillarHat_1 into it through the
 * control's EndDraw callback. The control is created in the Load handler, so SD stays null until
 * the form has loaded.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Snow;
namespace BasePlate
{
	public class MoForm : Form
	{
		private SnowDraw SD;

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		public MoForm()
		{
			InitializeComponent();
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private void MoForm_Load(object sender, EventArgs e)
		{
			SD = new Snow.SnowDraw();
			SD.Dock = DockStyle.Fill;
			SD.EndDraw = PDD;
			this.Controls.Add(SD);
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private void PDD(Snow.Geometry g)
		{
			// A fresh PillarHat_1 is built on every callback, so no drawing state is kept between
			// paints.
			new PillarHat_1().Draw(g);
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private void InitializeComponent()
		{
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// textBox1
			// 
			this.textBox1.Location = new System.Drawing.Point(325, 218);
			this.textBox1.Name = "textBox1";
			this.textBox1.Size = new System.Drawing.Size(100, 21);
			this.textBox1.TabIndex = 0;
			// 
			// MoForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(1026, 587);
			this.Controls.Add(this.textBox1);
			this.Name = "MoForm";
			this.Text = "钢筋展示";
			this.Load += new System.EventHandler(this.MoForm_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.TextBox textBox1;
	}
}
