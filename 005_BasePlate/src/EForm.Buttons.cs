/*
 * Implements the toolbar, title-bar and help actions of the main BasePlate window: window
 * printing, CAD export, entity copy and paste through the clipboard, and a panel fold toggle. It
 * also covers a save dialog tied to timer1, and downloading, unpacking and starting a helper
 * program kept under localPath. Copy and Paste share one byte layout: an 11-byte marker, an Int32
 * count, then for each entity its type name and its own serialized data. The download path runs in
 * order: files() checks for the helper, down() starts one background thread, and that thread runs
 * DownLoadFile, then unZipFile, then starts the program. SetPanel2 wires the custom title bar,
 * whose drag handlers share beginMove and the current cursor position.
 */
using ICSharpCode.SharpZipLib.Zip;
using Snow;
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using Grand;
using System.Net.NetworkInformation;
using System.Collections.Generic;
using System.Net;
using System.Diagnostics;

namespace BasePlate
{
	public partial class EForm : Form
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void Printing(Snow.Editor t)
		{
			// Asks for two corners. The second prompt draws a rubber-band rectangle anchored at
			// the first. Any cancelled prompt ends the command.
			PromptPointResult 点1 = t.GetPoint("点取第一个角点");
			if (点1.Status != PromptStatus.Normal) return;
			PromptPointResult 点2 = t.GetPoint("点取第二个角点", new Rectang2DJig(点1.Value.To2d(), System.Drawing.Color.White, 1));
			if (点2.Status != PromptStatus.Normal) return;
			var pointStart = 点1.Value;
			var rect = new Bound2d(pointStart.To2d(), 点2.Value.To2d());
			// Windows narrower or shorter than 100 drawing units are ignored, as are windows that
			// contain no entities.
			if (rect.Width < 100 || rect.Height < 100) return;
			var es = t.FindEntityAll(new Point3d(rect.X1, rect.Y1, 0), new Point3d(rect.X2, rect.Y2, 0));
			if (es.Count == 0) return;
			var form = new PrintingForm(t, new Point2d(rect.X1, rect.Y1), new Point2d(rect.X2, rect.Y2), es);
			t.ShowDialog(form);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		void toCAD()
		{
			// Gets the active SnowDraw for the command; a null result means there is nothing to
			// export.
			var sec = (SnowDraw)SnowAttribute.Command("输出CAD", null);
			if (sec == null) return;
			sec.Command(DrawCADTool.Draw);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		void Copy()
		{
			var sec = (SnowDraw)SnowAttribute.Command("复制图元", null);
			if (sec == null || sec.SeleEntityS.Count == 0) return;
			// Marker written ahead of the data; Paste checks these same 11 bytes before reading
			// anything.
			byte[] guid = new byte[] { 1, 3, 7, 8, 00, 8, 8, 7, 8, 3, 3 };
			SnowFile f = new SnowFile();
			f.Write(guid);
			f.WriteInt32(sec.SeleEntityS.Count);
			for (int i = 0; i < sec.SeleEntityS.Count; i++)
			{
				// The full type name is stored so Paste can recreate the entity before calling its
				// ReadFiele; WriteFiele and ReadFiele must read and write the same fields in the
				// same order.
				f.WriteString(sec.SeleEntityS[i].GetType().FullName);
				sec.SeleEntityS[i].WriteFiele(f);
			}
			// Called only after every selected entity has been serialized.
			sec.Reduction();
			byte[] bytes = f.ToArray();
			f.Close();
			// Wrapped under its type's name, as .NET wraps it; Mono's clipboard keeps only wrapped data.
			System.Windows.Forms.Clipboard.SetDataObject(new System.Windows.Forms.DataObject(typeof(byte[]).FullName, bytes), true);
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		void Paste()
		{
			var sec = (SnowDraw)SnowAttribute.Command("粘贴图元", null);
			if (sec == null) return;
			System.Windows.Forms.IDataObject v = System.Windows.Forms.Clipboard.GetDataObject();
			if (v == null) return;
			// Only byte-array clipboard data is accepted, which matches the format Copy stores.
			if (!v.GetDataPresent(typeof(byte[]))) return;
			byte[] read = (byte[])v.GetData(typeof(byte[]));
			// Data shorter than 30 bytes, or data without the Copy marker, is ignored.
			if (read.Length < 30) return;
			if (!(read[00] == 1 && read[1] == 3 && read[2] == 7 && read[3] == 8 && read[4] == 00 && read[5] == 8 && read[6] == 8 && read[7] == 7 && read[8] == 8 && read[9] == 3 && read[10] == 3)) return;
			SnowFile f = new SnowFile(read);
			// Skips the 11-byte marker to reach the entity count.
			f.Position = 11;
			int count = f.ReadInt32();
			if (count == 0) return;
			List<Entity> es = new List<Entity>();
			for (int i = 0; i < count; i++)
			{
				string fullType = f.ReadString();
				var m = Utility.Newobject(fullType);
				// An unknown type name stops the loop, but entities already read are still pasted.
				if (m == null) break;
				var es1 = (Entity)m;
				es1.ReadFiele(f);
				es.Add(es1);
			}
			f.Close();
			if (es.Count == 0) return;
			// The rebuilt entities are handed to a tool rather than inserted directly.
			sec.setTool(new ClipboardEntityTool(es));
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void toolStripLabel_fold_Click(object sender, EventArgs e)
		{
			// The label text stores the fold state. Collapsing saves the splitter distance in left
			// and narrows the panel to 25 px; expanding restores the saved value.
			if (this.toolStripLabel_fold.Text == "收起")
			{
				this.left = this.splitContainer1.SplitterDistance;
				this.splitContainer1.SplitterDistance = 25;
				this.toolStripLabel_fold.Text = "展开";
				this.toolStripLabel_fold.Image = Properties.Resources.left2;
			}
			else
			{
				this.splitContainer1.SplitterDistance = this.left;
				this.toolStripLabel_fold.Text = "收起";
				this.toolStripLabel_fold.Image = Properties.Resources.left;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_saveSetting_Click_1(object sender, EventArgs e)
		{
			// SaveForm receives timer1. A save happens only on OK, and the timer is restarted only
			// when its interval is above 50000 ms.
			SaveForm holeForm = new SaveForm(this.timer1);
			if (holeForm.ShowDialog() == DialogResult.OK)
			{
				SaveFile();
			}
			if (timer1.Interval > 50000)
			{
				timer1.Start();
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void timer1_Tick(object sender, EventArgs e)
		{
			// Each tick runs the same handler as the save button, so it opens the save dialog
			// again.
			Button_saveSetting_Click_1(sender, e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_mouse_Click(object sender, EventArgs e)
		{
			var f = new ToolForm();
			if (f.ShowDialog() == DialogResult.OK)
			{
				FormCollection fc = System.Windows.Forms.Application.OpenForms;
				for (int i = 0; i < fc.Count; i++)
				{
					if (fc[i] is CADForm) { } else if (fc[i] is CADForm) { }
				}
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_help_Click(object sender, EventArgs e)
		{
			// GetFiles returns full paths, so the "BasePlate" and ".txt" test applies to the whole
			// path. Every matching file is opened; the web page opens only when none matched.
			string appstartpath = System.Windows.Forms.Application.StartupPath + "\\help";
			bool not = true;
			if (Directory.Exists(appstartpath))
			{
				string[] files = Directory.GetFiles(appstartpath);
				foreach (string file in files)
				{
					if (file.Contains("BasePlate") && file.EndsWith(".txt"))
					{
						Process.Start(file);
						not = false;
					}
				}
			}
			if (not)
			{
				string url = @"https://forum.example/search.php?mod=forum&searchid=24182&orderby=lastpost&ascdesc=desc&searchsubmit=yes";
				openUrl(url);
			}
		}

		public static void openUrl(string url)
		{
			// A missing network only shows a warning; the URL is still opened.
			if (!NetworkInterface.GetIsNetworkAvailable())
			{
				MessageBox.Show("网络有故障");
			}
			if (string.IsNullOrEmpty(url)) return;
			using (System.Diagnostics.Process p = new System.Diagnostics.Process())
			{
				p.StartInfo.FileName = url;
				// Shell execution lets the OS open the URL with its default handler.
				p.StartInfo.UseShellExecute = true; //是否使用操作系统shell启动    
				p.Start();
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_xiaoE_Click(object sender, EventArgs e)
		{
			// If the helper is already running and the user answers No, nothing happens. Yes
			// continues as if it were not running.
			if (System.Diagnostics.Process.GetProcessesByName("XiaoE").Length > 0)
			{
				DialogResult d = MessageBox.Show("小E在线正在运行！是否重新启动小E在线?", "提示",
					MessageBoxButtons.YesNo, MessageBoxIcon.Information);
				if (d == DialogResult.No) return;
			}
			// files() returns true when something is missing, and the user is then offered a
			// download instead of a launch.
			if (files())
			{
				DialogResult MsgBoxResult = MessageBox.Show("本地缺少程序文件。\r\n是否现在下载?", "提示",
				MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
				if (MsgBoxResult == DialogResult.Yes)
				{
					if (!IsConnectedInternet())
					{
						MessageBox.Show("网络有故障请确认网络是否通顺！", "提示");
						return;
					}
					down();
				}
				return;
			}
			System.Diagnostics.Process process = System.Diagnostics.Process.Start(localPath + @"\XiaoE.exe");
			process.Dispose(); process.Close();
		}

		/// <summary>
		/// Returns true when localPath is absent or when any listed file is missing. In the second
		/// case it first deletes every listed file that does exist and every file in the WebDriver
		/// subfolder, so the download starts from a cleared folder. It returns false only when all
		/// files are present.
		/// </summary>
		static bool files()
		{
			if (!Directory.Exists(localPath))
			{
				return true;
			}
			List<String> Files = new List<string>();
			Files.Add(@"\XiaoE.exe");
			Files.Add(@"\selenium-api-2.53.0.jar");
			Files.Add(@"\selenium-java-client-driver.jar");

			Files.Add(@"\selenium-java-client-driver-1.0.2.jar");
			Files.Add(@"\selenium_java_client_driver.dll");
			Files.Add(@"\common-codec-1.10.jar");


			Files.Add(@"\commons-exec-1.3.jar");
			Files.Add(@"\commons-logging-1.2.jar");
			Files.Add(@"\httpclient-4.5.2.jar");
			Files.Add(@"\httpcore-4.4.4.jar");


			Files.Add(@"\junit-3.8.2.jar");
			Files.Add(@"\selenium-server-standalone-3.4.0.jar");
			Files.Add(@"\selenium-server-standalone-3.5.3.jar");
			Files.Add(@"\jetty-servlet-8.1.19.jar");
			Files.Add(@"\reflection-2.11.10.jar");

			Files.Add(@"\该文件夹存放驱动程序WebDriver.txt");

			foreach (string file in Files)
			{
				if (!System.IO.File.Exists(localPath + file))
				{
					foreach (string file2 in Files)
					{
						if (System.IO.File.Exists(localPath + file2))
						{
							System.IO.File.Delete(localPath + file2);
						}
					}
					string ss = localPath + @"\WebDriver";
					if (Directory.Exists(ss))
					{
						DirectoryInfo TheFolder = new DirectoryInfo(ss);
						FileInfo[] ThefileInfo = TheFolder.GetFiles();
						foreach (FileInfo NextFile in ThefileInfo)
						{
							NextFile.Delete();
						}
					}
					return true;
				}
			}
			return false;
		}

		static void down()
		{
			// myThread is static, so only one download runs at a time across all windows; a second
			// request while it is alive just shows a notice.
			if (myThread != null && myThread.IsAlive)
			{
				MessageBox.Show("正在下载小E程序", "提示");
				return;
			}
			myThread = new Thread(new ThreadStart(ThreadMethod));
			// As a background thread it does not keep the process alive after the UI exits.
			myThread.IsBackground = true;   //线程为后台线程
			myThread.Name = "download";      //线程名称为download
			myThread.Start();               //调用Start方法开始执行线程
		}

		/// <summary>
		/// Runs on the download thread. The start-up program is fetched only when it is absent from
		/// the startup folder. The package is deleted, and the helper started, only after both
		/// download and unzip succeed.
		/// </summary>
		static void ThreadMethod()
		{
			System.IO.Directory.CreateDirectory(localPath);//创建目录
			if (!System.IO.File.Exists(System.Windows.Forms.Application.StartupPath + "\\启动程序.exe"))
			{
				DownLoadFile(@"https://downloads.example/tools/Startup.exe", System.Windows.Forms.Application.StartupPath, "\\启动程序.exe");
			}
			if (DownLoadFile(@"https://downloads.example/tools/XiaoE1.1.zip", localPath, fileName))
			{
				if (unZipFile(localPath + fileName, localPath))
				{
					System.IO.File.Delete(localPath + fileName);//删除更新包  
					System.Diagnostics.Process process = System.Diagnostics.Process.Start(localPath + @"\XiaoE.exe");
					process.Dispose(); process.Close();
				}
			}
			else { MessageBox.Show("下载出错。\r\n请检查你的网络是否通顺", "提示"); }
		}

		static bool DownLoadFile(string strUrlFilePath, string strLocalDirPath, string fileName)
		{
			WebClient MyWebClient = new WebClient();
			// The path is a plain concatenation, so fileName must begin with a backslash, as
			// "\\启动程序.exe" does.
			string strLocalPath = strLocalDirPath + fileName; WebRequest request = null;
			//获取文件大小等信息
			try { request = WebRequest.Create(strUrlFilePath); } catch (Exception ex) { MessageBox.Show("出错：" + ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk); }
			try
			{
				MyWebClient.DownloadFile(strUrlFilePath, strLocalPath);
				MyWebClient.Dispose();
				request.Abort();
				// Returns true after a completed download; on any failure it shows the message and
				// returns false.
				return true;
			}
			catch (Exception ex)
			{
				MessageBox.Show("下载出错20：" + ex.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				MyWebClient.Dispose();
				request.Abort();
				return false;
			}
		}
		static bool IsConnectedInternet()
		{
			int I = 0;
			if (InternetGetConnectedState(out I, 0))
			{
				return true;
			}
			else
			{
				return false;
			}
		}


		private static bool unZipFile(string TargetFile, string fileDir)
		{
			try
			{
				ZipInputStream s = new ZipInputStream(System.IO.File.OpenRead(TargetFile.Trim()));
				ZipEntry theEntry;
				string rootDir = fileDir; string filefun = "";
				// Entries whose resolved full path falls outside fileDir are skipped, so
				// extraction stays within that folder.
				string baseDir = Path.GetFullPath(fileDir).TrimEnd('\\', '/') + "\\";
				while ((theEntry = s.GetNextEntry()) != null)
				{
					string entryPath = Path.GetFullPath(Path.Combine(fileDir, theEntry.Name));
					if (!entryPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase))
					{
						continue;
					}
					// filefun is the first path segment plus a trailing backslash when the
					// directory is nested, and the whole directory name otherwise. It only equals
					// directoryName in the single-level case, where it yields the same rootDir as
					// the code above.
					filefun = Path.GetDirectoryName(theEntry.Name);
					if (filefun.IndexOf("\\") >= 0)
					{
						filefun = filefun.Substring(0, filefun.IndexOf("\\") + 1);
					}

					string directoryName = Path.GetDirectoryName(theEntry.Name);
					string fileName = Path.GetFileName(theEntry.Name);
					// For example, "lib\x.jar" creates fileDir\lib and writes x.jar there, while
					// "readme.txt" is written directly into fileDir. Directory-only entries have
					// an empty fileName, so only their folder is created.
					if (directoryName != "")
					{
						rootDir = fileDir + "\\" + directoryName;
						if (!Directory.Exists(rootDir))
						{
							Directory.CreateDirectory(rootDir);
						}
					}
					else
					{
						if (directoryName == "" && fileName != "")
						{
							rootDir = fileDir;
						}
						else if (directoryName != "" && fileName != "" && directoryName.IndexOf("\\") > 0)
						{
							rootDir = fileDir + "\\" + directoryName;
						}
					}
					if (directoryName == filefun)
					{
						rootDir = fileDir + "\\" + filefun;
					}
					if (fileName != String.Empty)
					{
						FileStream streamWriter = File.Create(rootDir + "\\" + fileName);
						int size = 2048;
						byte[] data = new byte[2048];
						while (true)
						{
							// Copies the current entry in 2048-byte chunks until Read returns 0 at
							// the entry's end.
							size = s.Read(data, 0, data.Length);
							if (size > 0)
							{
								streamWriter.Write(data, 0, size);
							}
							else
							{
								break;
							}
						}
						streamWriter.Close();
					}
				}
				s.Close();
				return true;
			}
			catch (System.Exception)
			{
				return false;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_video_Click(object sender, EventArgs e)
		{
			string url = @"https://i.youku.com/i/sampleuser/videos?spm=a2hww.20023042.scg.3~3~3";
			openUrl(url);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_about_Click(object sender, EventArgs e)
		{
			BasePlate.关于.FormAbout frm = new BasePlate.关于.FormAbout();
			frm.ShowDialog();
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void SetPanel2()
		{
			// Each call adds further subscriptions, so this must run once or every handler would
			// fire repeatedly. panel2 and label1 share the drag and double-click handlers so the
			// whole title area behaves as one.
			var ss = new PictureBox[] { pictureBox_close, pictureBox_max, pictureBox_min, pictureBox_redo, pictureBox_save, pictureBox_undo };
			foreach (PictureBox p in ss)
			{
				p.MouseEnter += this.pictureBox_MouseEnter;
				p.MouseLeave += this.pictureBox_MouseLeave;
			}
			this.pictureBox_save.Click += this.pictureBox_save_Click;
			this.pictureBox_redo.Click += this.pictureBox_redo_Click;
			this.pictureBox_undo.Click += this.pictureBox_undo_Click;
			this.pictureBox_max.Click += this.MaxForm;
			this.panel2.DoubleClick += this.MaxForm;
			this.label1.DoubleClick += this.MaxForm;
			this.pictureBox_close.Click += this.pictureBox_close_Click;
			this.pictureBox_min.Click += this.pictureBox_min_Click;
			this.panel2.MouseDown += this.panel2_MouseDown;
			this.panel2.MouseMove += this.panel2_MouseMove;
			this.panel2.MouseUp += this.panel2_MouseUp;
			this.label1.MouseDown += this.panel2_MouseDown;
			this.label1.MouseMove += this.panel2_MouseMove;
			this.label1.MouseUp += this.panel2_MouseUp;
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_close_Click(object sender, EventArgs e)
		{
			// Calls the closing handler directly with null arguments, so that handler must not
			// rely on sender or e.
			this.EForm_FormClosing(null, null);
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_min_Click(object sender, EventArgs e)
		{
			this.WindowState = FormWindowState.Minimized;
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void MaxForm(object s, EventArgs e)
		{
			if (this.WindowState == FormWindowState.Maximized)
			{
				this.WindowState = FormWindowState.Normal;
				// On restore the form is centred in the primary working area. For example, an area
				// of 1920x1040 and a form of 1200x800 give x = 960 - 600 = 360 and y = 520 - 400 =
				// 120.
				int windowWidth = SystemInformation.WorkingArea.Width / 2;          //获取当前系统工作区宽度
				int windowHeight = SystemInformation.WorkingArea.Height / 2;        //获取当前系统工作区高度
				int formWidth = Size.Width / 2;                                     //获取窗体宽度
				int formHeight = Size.Height / 2;                                   //获取窗体高度
				int x = windowWidth - formWidth;
				int y = windowHeight - formHeight;
				Location = new System.Drawing.Point(x, y);                          //设置窗体在当前窗口显示的位置
			}
			else
			{
				this.WindowState = FormWindowState.Maximized;
			}
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_MouseEnter(object sender, EventArgs e)
		{
			PictureBox p = sender as PictureBox;
			// The button is identified by control Name: the close button gets a red highlight and
			// the others a blue-grey one. MouseLeave clears both back to transparent.
			if (p.Name == "pictureBox_close")
			{
				p.BackColor = System.Drawing.Color.FromArgb(255, 170, 170);
			}
			else
			{
				p.BackColor = System.Drawing.Color.FromArgb(189, 205, 223);
			}
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_MouseLeave(object sender, EventArgs e)
		{
			PictureBox p = sender as PictureBox;
			p.BackColor = System.Drawing.Color.Transparent;
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_save_Click(object sender, EventArgs e)
		{
			this.SaveFile();
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_undo_Click(object sender, EventArgs e)
		{
			Undo();
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_redo_Click(object sender, EventArgs e)
		{
			Redo();
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void panel2_MouseDown(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				// Records the cursor's screen position as the anchor for dragging.
				this.beginMove = true;
				currentXPosition = System.Windows.Forms.Control.MousePosition.X;    //鼠标的x坐标为当前窗体左边距离currentXPosition
				currentYPosition = System.Windows.Forms.Control.MousePosition.Y;    //鼠标的y坐标为当前窗体顶边距离currentYPosition
			}
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void panel2_MouseMove(object sender, MouseEventArgs e)
		{
			if (this.beginMove)
			{
				// The form moves by the cursor's change since the last event, and then the anchor
				// is updated. For example, the cursor going from X 500 to 512 adds 12 to Left.
				Left = Left + (System.Windows.Forms.Control.MousePosition.X - currentXPosition); //根据鼠标x坐标确定窗体的左边坐标x
				Top = Top + (System.Windows.Forms.Control.MousePosition.Y - currentYPosition);  //根据鼠标的y坐标窗体的顶边坐标y
				currentXPosition = System.Windows.Forms.Control.MousePosition.X;
				currentYPosition = System.Windows.Forms.Control.MousePosition.Y;
			}
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void panel2_MouseUp(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				// Releasing the left button ends the drag and clears the anchor.
				currentXPosition = 0;
				currentYPosition = 0;
				beginMove = false;
			}
		}
	}
}
