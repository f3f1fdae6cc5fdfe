/*
 * A borderless TopMost splash that plays the loading animation resource. The constructor reads the
 * frame count and sizes the form to the image. Load starts a 40 ms timer, and each tick draws the
 * next frame and wraps back to the first. CloseForm lets another thread close it through Invoke.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using Snow;
using Grand;
using System.Drawing.Imaging;

namespace BasePlate
{
	public class FileShowForm : Form
	{
		int Count;
		int Count2;
		FrameDimension ImgFrmDim;
		
		private System.ComponentModel.IContainer components;
		private Timer timer1;
		
		public FileShowForm()
		{
			//
			// The InitializeComponent() call is required for Windows Forms designer support.
			//
			InitializeComponent();
			
			// Uses the image's first frame dimension to count and select the frames of the
			// animation.
			ImgFrmDim = new FrameDimension(BasePlate.Properties.Resources.loading.FrameDimensionsList[0]);
			Count = BasePlate.Properties.Resources.loading.GetFrameCount(ImgFrmDim);
			this.Size = BasePlate.Properties.Resources.loading.Size;
		}

		private void FileShowForm_Load(object sender, EventArgs e)
		{
			timer1.Start();
		}
		
		void Draw()
		{
			Image objImg = BasePlate.Properties.Resources.loading;
			objImg.SelectActiveFrame(ImgFrmDim,Count2);
			
			// Paints straight onto the window on each tick instead of in a Paint handler.
			Graphics g = this.CreateGraphics();
			g.DrawImage(objImg,0,0);
			Count2++;
			// Wraps the frame index: with 12 frames, after frame 11 is drawn Count2 becomes 12 and
			// resets to 0.
			if (Count2>=Count) Count2 = 0;
		}
		
		
		private void timer1_Tick(object sender, EventArgs e)
		{
			Draw();
		}
		
		/// <summary>
		/// 关闭本窗体
		/// </summary>
		public static void CloseForm(FileShowForm f)
		{
			// Static with a form parameter so it fits Action<FileShowForm> for CADForm's Invoke
			// call.
			f.Close();
		}
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		
		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.timer1 = new Timer(this.components);
			this.SuspendLayout();
			// 
			// timer1
			// 
			this.timer1.Interval = 40;
			this.timer1.Tick += new EventHandler(this.timer1_Tick);
			// 
			// FileShowForm
			// 
			this.AutoScaleDimensions = new SizeF(6F, 12F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.BackColor = Color.White;
			this.ClientSize = new Size(432, 171);
			this.DoubleBuffered = true;
			this.FormBorderStyle = FormBorderStyle.None;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FileShowForm";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.SizeGripStyle = SizeGripStyle.Show;
			this.StartPosition = FormStartPosition.CenterScreen;
			this.Text = "FileShowForm";
			this.TopMost = true;
			this.Load += new EventHandler(this.FileShowForm_Load);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
