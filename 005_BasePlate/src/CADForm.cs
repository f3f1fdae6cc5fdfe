/*
 * Hosts a drawing control under a toolbar with two buttons: one opens a DXF or DWG file, the other
 * splits out selected outlines. While a file loads, a splash form runs on its own STA thread so
 * that it keeps animating while the load blocks this form's UI thread. CloseShow then shuts the
 * splash down and joins its thread. The split button hands _Fenge to the drawing control. _Fenge
 * prompts for entities and passes them, through Add, to the project given to the constructor.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Threading;
using Grand;
using System.Reflection;
using System.Runtime.CompilerServices;

using Snow;
namespace BasePlate
{
	class CADForm :  Form
	{
		
		private EProject project;
		/// <summary>
		/// Written by the splash thread in Show_Form and read on the UI thread by CloseShow, which
		/// polls until it is set.
		/// </summary>
		private FileShowForm myFileShowForm;
		/// <summary>
		/// Stays null until the first file open starts the splash. FormClosed checks it for null
		/// before aborting it.
		/// </summary>
		private Thread OpenThread;
		
		
		private System.ComponentModel.IContainer components;
		private ToolStrip toolStrip1;
		private ToolStripButton toolStripButton1;
		private ToolStripButton toolStripButton2;
		private SnowDraw snowDraw;		
		
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public CADForm(EProject p)
		{
			InitializeComponent();
			project = p;
		}
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void CADForm_Load(object sender, EventArgs e)
		{
		}
		
		public SnowDraw GetSnowDraw2
		{
            [MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return snowDraw;
			}
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void OpenDXF()
		{
			OpenFileDialog fd = new OpenFileDialog();
			fd.Filter = "CAD件(*.DXF;*.DWG;.*.dwx)|*.DXF;*.DWG;*.DWX";
			fd.Title = "打开原CAD";
			if (fd.ShowDialog()== DialogResult.OK)
			{
				// An occupied file is rejected before any splash thread starts, so CloseShow never
				// runs in that case.
				if(Grand.API.FileOccupy(fd.FileName))
				{
					System.Windows.Forms.MessageBox.Show ("您打开的文件已被打开!");
					return;
				}
                // Application.Run in Show_Form gives the splash its own message loop, and Windows
                // Forms needs that thread to be STA. OpenDwg below blocks this thread until it
                // returns.
                OpenThread = new Thread(Show_Form);
				OpenThread.SetApartmentState(System.Threading.ApartmentState.STA);
				OpenThread.Start();
				
				// In both branches the splash is closed before anything else happens, and closing
				// it first keeps the TopMost splash from covering the message box.
				if(snowDraw.OpenDwg(fd.FileName) == false)
				{
					CloseShow();
					MessageBox.Show ("该文件不是标准A4（297×210mm的DXF或DWG格式文件），请选择重新导出(标准A4)。");
				}
				else
				{
					CloseShow();
				}
				
			}

		}
		
		
		/// <summary>
		/// Closes the splash on its own thread once it is up, and waits for that thread to end.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void CloseShow()
		{
			// Waits until the splash exists and has a window handle, because Invoke needs one. The
			// IsAlive check stops the loop if the thread ends before that.
			while (OpenThread.IsAlive && (myFileShowForm == null || !myFileShowForm.IsHandleCreated))
				Thread.Sleep(10);
			// Invoke runs CloseForm on the splash's own thread. Closing the form ends
			// Application.Run there, so the Join below can return.
			if (OpenThread.IsAlive)
				myFileShowForm.Invoke(new Action<FileShowForm>(FileShowForm.CloseForm), myFileShowForm);
			OpenThread.Join();
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private object getSnowType(string n)
		{
			// Looks the name up as a full type name in the assembly that holds Snow.SnowFile. It
			// returns null for an unknown name and otherwise creates an instance with the
			// parameterless constructor.
			Assembly snowAssembly = typeof(Snow.SnowFile).Assembly;
			Type snowType = snowAssembly.GetType(n);
			if (snowType == null)
			{
				return null;
			}
			return Activator.CreateInstance(snowType);
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void Show_Form()
		{
			// The field is set before Run so CloseShow can see the form. Its handle only exists
			// once Run shows it.
			myFileShowForm = new FileShowForm();
			Application.Run(myFileShowForm);
			
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void toolStripButton1_Click(object sender, EventArgs e)
		{
			OpenDXF();
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void toolStripButton2_Click(object sender, EventArgs e)				//分割
		{
			snowDraw.Command(_Fenge);
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void CADForm_FormClosed(object sender, FormClosedEventArgs e)
		{
			// Guards against closing the form before any file was opened, when no splash thread
			// exists.
			if (OpenThread != null)
			{
				OpenThread.Abort();
				OpenThread = null;
			}
			snowDraw.Dispose();
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void _Fenge(Editor t)
		{
			// A cancelled or failed selection ends the command with the project unchanged.
			PromptEntitySResult r = t.SelectEntityS("请选择边界上的轮廓线:", null);
				
			if (r.Status != PromptStatus.OK) return;
			t.Invoke(Add, project, r.Value);
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void Add(EProject p, Entity[] es)
		{
			// The selected entities are added to the project as one drawing.
			p.AddDrawing("", es);
		}
		
		
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void Dispose(bool disposing)
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(CADForm));
			this.toolStrip1 = new ToolStrip();
			this.toolStripButton1 = new ToolStripButton();
			this.toolStripButton2 = new ToolStripButton();
	        this.snowDraw = new Snow.SnowDraw();
	        this.toolStrip1.SuspendLayout();
	        this.SuspendLayout();
	        // 
	        // toolStrip1
	        // 
	        this.toolStrip1.Items.AddRange(new ToolStripItem[] { this.toolStripButton1, this.toolStripButton2});
	        this.toolStrip1.Location = new Point(0, 0);
	        this.toolStrip1.Name = "toolStrip1";
	        this.toolStrip1.Size = new Size(1010, 25);
	        this.toolStrip1.TabIndex = 0;
	        this.toolStrip1.Text = "toolStrip1";
	        // 
	        // toolStripButton1
	        // 
	        this.toolStripButton1.DisplayStyle = ToolStripItemDisplayStyle.Image;
	        this.toolStripButton1.Image = (Image)resources.GetObject("toolStripButton1.Image");
	        this.toolStripButton1.ImageTransparentColor = Color.Magenta;
	        this.toolStripButton1.Name = "toolStripButton1";
	        this.toolStripButton1.Size = new Size(23, 22);
	        this.toolStripButton1.Text = "打开原CAD图";
	        this.toolStripButton1.Click += new EventHandler(this.toolStripButton1_Click);
	        // 
	        // toolStripButton2
	        // 
	        this.toolStripButton2.DisplayStyle = ToolStripItemDisplayStyle.Image;
	        this.toolStripButton2.Image = (Image)resources.GetObject("toolStripButton2.Image");
	        this.toolStripButton2.ImageTransparentColor = Color.Magenta;
	        this.toolStripButton2.Name = "toolStripButton2";
	        this.toolStripButton2.Size = new Size(23, 22);
	        this.toolStripButton2.Text = "分割";
	        this.toolStripButton2.Click += new EventHandler(this.toolStripButton2_Click);

	        // 
	        // snowDraw
	        // 
	        this.snowDraw.BackColor = Color.Black;
	        this.snowDraw.Dock = DockStyle.Fill;
	        this.snowDraw.Location = new Point(0,25);
	        this.snowDraw.Name = "snowDraw";
	        this.snowDraw.Size = new Size(1010, 525);
	        this.snowDraw.TabIndex = 4;
	        // 
	        // CADForm
	        // 
	        this.AutoScaleDimensions = new SizeF(6F, 12F);
	        this.AutoScaleMode = AutoScaleMode.Font;
	        this.ClientSize = new Size(1010, 550);
			this.Controls.Add(this.snowDraw);
			this.Controls.Add(this.toolStrip1);
			this.Name = "Form2";
			this.Text = "轮廓分割";
			this.FormClosed += new FormClosedEventHandler(this.CADForm_FormClosed);
			this.Load += new EventHandler(this.CADForm_Load);
			this.toolStrip1.ResumeLayout(false);
			this.toolStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
