/*
 * Handles the main form's buttons and its custom title bar. Drawing commands first ask
 * SnowAttribute.Command for the current SnowDraw and stop when it gives null; they then pass a
 * CommandVoid to draw.Command or set a tool. These commands print an area, export to CAD, and copy
 * or paste entities through the clipboard. Copy and Paste share one byte layout: an 11-byte
 * header, an Int32 entity count, then each entity's full type name followed by its WriteFiele
 * data. The helper-program buttons check, download, unzip and start files under the static
 * localPath, and use the static myThread so only one download runs at a time.
 */
using System;
using System.IO;
using System.Net;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Drawing;
using System.Net.NetworkInformation;
using System.Threading;
using BasePlate.Properties;
using Grand;
using ICSharpCode.SharpZipLib.Zip;
using Snow;

namespace BasePlate
{
	public partial class MForm : Form
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Print()
		{
			// When Rd1 gives null, a message unpacked from Settings.Default.c is shown and nothing
			// is printed.
			if (Rd1() == null)
			{
				MessageBox.Show(webzip.GZipDecompressString(Settings.Default.c), title, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			Snow.SnowDraw draw = (Snow.SnowDraw)Snow.SnowAttribute.Command(EncodedStrings.Get(16028), null);
			if (draw == null)
			{
				return;
			}
			// Printing runs as the drawing's command and receives its Editor.
			draw.Command(new Snow.SnowDraw.CommandVoid(Printing));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void Printing(Snow.Editor t)
		{
			Snow.PromptPointResult firstPoint = t.GetPoint(EncodedStrings.Get(16054));
			if (firstPoint.Status != Snow.PromptStatus.OK)
			{
				return;
			}
			// The second corner is picked with a white rectangle jig anchored at the first point.
			Snow.PromptPointResult secondPoint = t.GetPoint(EncodedStrings.Get(16072), new Snow.Rectang2DJig(firstPoint.Value.To2d(), System.Drawing.Color.White, 1.0));
			if (secondPoint.Status != Snow.PromptStatus.OK)
			{
				return;
			}
			Grand.Bound2d bound = new Grand.Bound2d(firstPoint.Value.To2d(), secondPoint.Value.To2d());
			// A window under 100 units on either side is dropped; corners (0,0) and (250,80) give
			// a height of 80, so nothing is printed.
			if (bound.Width < 100.0 || bound.Height < 100.0)
			{
				return;
			}
			List<Snow.Entity> entities = t.FindEntityAll(new Grand.Point3d(bound.X1, bound.Y1, 0.0), new Grand.Point3d(bound.X2, bound.Y2, 0.0), false, null);
			if (entities.Count == 0)
			{
				return;
			}
			// PrintingForm gets the window's lower and upper corners and only the entities found
			// inside it.
			PrintingForm printingForm = new PrintingForm(t, new Grand.Point2d(bound.X1, bound.Y1), new Grand.Point2d(bound.X2, bound.Y2), entities);
			t.ShowDialog(printingForm);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void toCAD()
		{
			Snow.SnowDraw draw = (Snow.SnowDraw)Snow.SnowAttribute.Command(EncodedStrings.Get(16086), null);
			if (draw == null)
			{
				return;
			}
			draw.Command(new Snow.SnowDraw.CommandVoid(DrawCADTool.Draw));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Copy()
		{
			Snow.SnowDraw draw = (Snow.SnowDraw)Snow.SnowAttribute.Command(EncodedStrings.Get(16112), null);
			if (draw == null || draw.SeleEntityS.Count == 0)
			{
				return;
			}
			// Paste compares the same 11 bytes before reading anything, so both methods must
			// change together.
			byte[] header = new byte[] { 1, 3, 7, 8, 0, 8, 8, 7, 8, 3, 3 };
			Snow.SnowFile file = new Snow.SnowFile();
			file.Write(header);
			file.WriteInt32(draw.SeleEntityS.Count);
			for (int i = 0; i < draw.SeleEntityS.Count; i++)
			{
				// The full type name comes first so Paste can build the entity with
				// Utility.Newobject before ReadFiele fills it; the order of type name, then
				// WriteFiele, must match Paste's reads.
				file.WriteString(draw.SeleEntityS[i].GetType().FullName);
				draw.SeleEntityS[i].WriteFiele(file);
			}
			draw.Reduction();
			// The bytes are taken before Close.
			byte[] data = file.ToArray();
			file.Close();
			// Wrapped under its type's name, as .NET wraps it; Mono's clipboard keeps only wrapped data.
			Clipboard.SetDataObject(new DataObject(typeof(byte[]).FullName, data), true);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Paste()
		{
			Snow.SnowDraw draw = (Snow.SnowDraw)Snow.SnowAttribute.Command(EncodedStrings.Get(16138), null);
			if (draw == null)
			{
				return;
			}
			IDataObject dataObject = Clipboard.GetDataObject();
			if (dataObject == null)
			{
				return;
			}
			// Only data stored under the byte[] type is read, the form Copy puts on the clipboard.
			if (!dataObject.GetDataPresent(typeof(byte[])))
			{
				return;
			}
			byte[] data = (byte[])dataObject.GetData(typeof(byte[]));
			if (data.Length < 30)
			{
				return;
			}
			// Data without Copy's header, or shorter than 30 bytes, is ignored.
			if (data[0] != 1 || data[1] != 3 || data[2] != 7 || data[3] != 8 || data[4] != 0 || data[5] != 8 || data[6] != 8 || data[7] != 7 || data[8] != 8 || data[9] != 3 || data[10] != 3)
			{
				return;
			}
			Snow.SnowFile file = new Snow.SnowFile(data);
			// Reading starts after the 11 header bytes, where Copy wrote the entity count.
			file.Position = 11;
			int count = file.ReadInt32();
			if (count == 0)
			{
				return;
			}
			List<Snow.Entity> entities = new List<Snow.Entity>();
			for (int i = 0; i < count; i++)
			{
				string typeName = file.ReadString();
				object instance = Utility.Newobject(typeName);
				// An unknown type name stops the loop, because the stream holds no length that
				// would let that entity's fields be skipped; entities read before it are still
				// pasted.
				if (instance == null)
				{
					break;
				}
				Snow.Entity entity = (Snow.Entity)instance;
				entity.ReadFiele(file);
				entities.Add(entity);
			}
			file.Close();
			if (entities.Count == 0)
			{
				return;
			}
			// The pasted entities are handed to ClipboardEntityTool as the drawing's current tool.
			draw.setTool(new ClipboardEntityTool(entities));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void toolStripLabel_fold_Click(object sender, EventArgs e)
		{
			// The label's text tells the state. Folding stores the splitter distance in left and
			// narrows the panel to 25; unfolding restores left.
			if (toolStripLabel_fold.Text == EncodedStrings.Get(16164))
			{
				left = splitContainer1.SplitterDistance;
				splitContainer1.SplitterDistance = 25;
				toolStripLabel_fold.Text = EncodedStrings.Get(16172);
				toolStripLabel_fold.Image = Resources.left2;
				return;
			}
			splitContainer1.SplitterDistance = left;
			toolStripLabel_fold.Text = EncodedStrings.Get(16180);
			toolStripLabel_fold.Image = Resources.left;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_saveSetting_Click_1(object sender, EventArgs e)
		{
			// SaveFile runs only when SaveForm closes with OK. Afterwards timer1 is restarted when
			// its interval exceeds 50000 ms: 60000 restarts it, while 30000 leaves it as it is.
			if (new SaveForm(timer1).ShowDialog() == DialogResult.OK)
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
			// Each tick reopens the save dialog through the button's own handler.
			Button_saveSetting_Click_1(sender, e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_mouse_Click(object sender, EventArgs e)
		{
			ToolForm toolForm = new ToolForm();
			toolForm.ShowDialog();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_help_Click(object sender, EventArgs e)
		{
			string helpDir = Application.StartupPath + EncodedStrings.Get(16188);
			bool useOnline = true;
			// Every file in the help folder whose name holds the given part and ends with the
			// given extension is started. When the folder is missing or nothing matches, the
			// online page opens instead.
			if (Directory.Exists(helpDir))
			{
				string[] helpFiles = Directory.GetFiles(helpDir);
				foreach (string helpFile in helpFiles)
				{
					if (helpFile.Contains(EncodedStrings.Get(16204)) && helpFile.EndsWith(EncodedStrings.Get(16220)))
					{
						Process.Start(helpFile);
						useOnline = false;
					}
				}
			}
			if (useOnline)
			{
				openUrl(EncodedStrings.Get(16232));
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public static void openUrl(string url)
		{
			// When no network is available, a message is shown before the process is started.
			if (!NetworkInterface.GetIsNetworkAvailable())
			{
				MessageBox.Show(EncodedStrings.Get(16292));
			}
			using (Process process = new Process())
			{
				// The process runs with no window and redirected input; the formatted command line
				// that carries the url is written to its standard input.
				process.StartInfo.FileName = EncodedStrings.Get(16336);
				process.StartInfo.UseShellExecute = false;
				process.StartInfo.RedirectStandardInput = true;
				process.StartInfo.RedirectStandardOutput = true;
				process.StartInfo.RedirectStandardError = true;
				process.StartInfo.CreateNoWindow = true;
				process.Start();
				string command = string.Format(EncodedStrings.Get(16354), EncodedStrings.Get(16484), url);
				process.StandardInput.WriteLine(command);
				process.StandardInput.AutoFlush = true;
				// WaitForExit blocks the caller until the started process ends.
				process.WaitForExit();
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_xiaoE_Click(object sender, EventArgs e)
		{
			// When a process of the given name is already running, the user is asked whether to go
			// on; No stops here.
			if (Process.GetProcessesByName(EncodedStrings.Get(16498)).Length > 0)
			{
				DialogResult result = MessageBox.Show(EncodedStrings.Get(16512), EncodedStrings.Get(16556), MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
				if (result == DialogResult.No)
				{
					return;
				}
			}
			// files() is true when the helper set is incomplete. The user is then offered a
			// download, which needs a connection; otherwise the program under localPath is started
			// directly.
			if (files())
			{
				if (MessageBox.Show(EncodedStrings.Get(16568), EncodedStrings.Get(16590), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
				{
					if (!IsConnectedInternet())
					{
						MessageBox.Show(EncodedStrings.Get(16598), EncodedStrings.Get(16642));
						return;
					}
					down();
				}
				return;
			}
			Process process = Process.Start(localPath + EncodedStrings.Get(16654));
			process.Dispose();
			process.Close();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool files()
		{
			// Gives true when localPath is missing or any listed file is absent. In the absent
			// case every listed file that does exist, and every file in the subfolder, is deleted
			// first. That way the download rebuilds the whole set. Gives false only when all 18
			// files exist.
			if (!Directory.Exists(localPath))
			{
				return true;
			}
			List<string> requiredFiles = new List<string>();
			requiredFiles.Add(EncodedStrings.Get(16676));
			requiredFiles.Add(EncodedStrings.Get(16708));
			requiredFiles.Add(EncodedStrings.Get(16730));
			requiredFiles.Add(EncodedStrings.Get(16784));
			requiredFiles.Add(EncodedStrings.Get(16824));
			requiredFiles.Add(EncodedStrings.Get(16846));
			requiredFiles.Add(EncodedStrings.Get(16882));
			requiredFiles.Add(EncodedStrings.Get(16904));
			requiredFiles.Add(EncodedStrings.Get(16946));
			requiredFiles.Add(EncodedStrings.Get(16980));
			requiredFiles.Add(EncodedStrings.Get(17012));
			requiredFiles.Add(EncodedStrings.Get(17052));
			requiredFiles.Add(EncodedStrings.Get(17102));
			requiredFiles.Add(EncodedStrings.Get(17152));
			requiredFiles.Add(EncodedStrings.Get(17200));
			requiredFiles.Add(EncodedStrings.Get(17230));
			requiredFiles.Add(EncodedStrings.Get(17268));
			requiredFiles.Add(EncodedStrings.Get(17304));
			foreach (string requiredFile in requiredFiles)
			{
				if (!File.Exists(localPath + requiredFile))
				{
					foreach (string existingFile in requiredFiles)
					{
						if (File.Exists(localPath + existingFile))
						{
							File.Delete(localPath + existingFile);
						}
					}
					string subDir = localPath + EncodedStrings.Get(17342);
					if (Directory.Exists(subDir))
					{
						DirectoryInfo dirInfo = new DirectoryInfo(subDir);
						FileInfo[] subFiles = dirInfo.GetFiles();
						foreach (FileInfo subFile in subFiles)
						{
							subFile.Delete();
						}
					}
					return true;
				}
			}
			return false;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void down()
		{
			// Only one download thread runs at a time; a second request while it is alive just
			// shows a message.
			if (myThread != null && myThread.IsAlive)
			{
				MessageBox.Show(EncodedStrings.Get(17362), EncodedStrings.Get(17390));
				return;
			}
			myThread = new Thread(new ThreadStart(ThreadMethod));
			// As a background thread, it does not keep the process alive when the program exits.
			myThread.IsBackground = true;
			myThread.Name = EncodedStrings.Get(17402);
			myThread.Start();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool DownLoadFile(string strUrlFilePath, string strLocalDirPath, string fileName)
		{
			WebClient client = new WebClient();
			// The target is strLocalDirPath and fileName joined as they stand, with no separator
			// added.
			string localFile = strLocalDirPath + fileName;
			WebRequest request = null;
			try
			{
				request = WebRequest.Create(strUrlFilePath);
			}
			catch (Exception ex)
			{
				MessageBox.Show(EncodedStrings.Get(17420) + ex.Message, EncodedStrings.Get(17438), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
			try
			{
				client.DownloadFile(strUrlFilePath, localFile);
				client.Dispose();
				request.Abort();
				return true;
			}
			catch (Exception ex)
			{
				// A failed download is reported in a message box and gives false, which
				// ThreadMethod uses to skip unzipping.
				MessageBox.Show(EncodedStrings.Get(17450) + ex.Message, EncodedStrings.Get(17468), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				client.Dispose();
				request.Abort();
				return false;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool IsConnectedInternet()
		{
			int connectionDescription = 0;
			// Only the return value of InternetGetConnectedState is used; the flags it writes out
			// are ignored.
			if (InternetGetConnectedState(out connectionDescription, 0))
			{
				return true;
			}
			return false;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ThreadMethod()
		{
			// Steps run in order: create localPath, fetch a file into the startup folder if it is
			// absent, download the archive as fileName, unzip it into localPath, then delete the
			// archive and start the program from it.
			Directory.CreateDirectory(localPath);
			if (!File.Exists(Application.StartupPath + EncodedStrings.Get(17480)))
			{
				DownLoadFile(EncodedStrings.Get(17540), Application.StartupPath, EncodedStrings.Get(17650));
			}
			if (DownLoadFile(EncodedStrings.Get(17710), localPath, fileName))
			{
				// When unzipping fails, the archive stays on disk and nothing is started.
				if (unZipFile(localPath + fileName, localPath))
				{
					File.Delete(localPath + fileName);
					Process process = Process.Start(localPath + EncodedStrings.Get(17794));
					process.Dispose();
					process.Close();
				}
			}
			else
			{
				MessageBox.Show(EncodedStrings.Get(17816), EncodedStrings.Get(17846));
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool unZipFile(string TargetFile, string fileDir)
		{
			try
			{
				ZipInputStream zipInputStream = new ZipInputStream(File.OpenRead(TargetFile.Trim()));
				ZipEntry entry;
				string str = fileDir;
				string str1 = "";
				while ((entry = zipInputStream.GetNextEntry()) != null)
				{
					// str1 holds the first directory segment of the entry's path.
					str1 = Path.GetDirectoryName(entry.Name);
					if (str1.IndexOf("\\") >= 0)
					{
						str1 = str1.Substring(0, str1.IndexOf("\\") + 1);
					}
					string directoryName = Path.GetDirectoryName(entry.Name);
					string fileName = Path.GetFileName(entry.Name);
					// Entries whose folder, or whose file path, resolves outside fileDir are
					// skipped. An entry "..\x.txt" has folder "..", which leads above fileDir, so
					// it is not written.
					if (directoryName != "" && !IsWithinDirectory(fileDir, string.Concat(fileDir, "\\", directoryName)))
					{
						continue;
					}
					if (directoryName != "")
					{
						str = string.Concat(fileDir, "\\", directoryName);
						if (!Directory.Exists(str))
						{
							Directory.CreateDirectory(str);
						}
					}
					else if (directoryName == "" && fileName != "")
					{
						str = fileDir;
					}
					else if (directoryName != "" && fileName != "" && directoryName.IndexOf("\\") > 0)
					{
						str = string.Concat(fileDir, "\\", directoryName);
					}
					if (directoryName == str1)
					{
						str = string.Concat(fileDir, "\\", str1);
					}
					if (fileName != string.Empty)
					{
						if (!IsWithinDirectory(fileDir, string.Concat(str, "\\", fileName)))
						{
							continue;
						}
						FileStream fileStream = File.Create(string.Concat(str, "\\", fileName));
						// The entry is copied in 2048-byte chunks until Read returns 0 at the end
						// of the entry.
						int num = 2048;
						byte[] numArray = new byte[num];
						while (true)
						{
							num = zipInputStream.Read(numArray, 0, numArray.Length);
							if (num <= 0)
							{
								break;
							}
							fileStream.Write(numArray, 0, num);
						}
						fileStream.Close();
					}
				}
				zipInputStream.Close();
				return true;
			}
			catch (Exception)
			{
			}
			// Any exception while unzipping makes the result false.
			return false;
		}

		private static bool IsWithinDirectory(string baseDir, string path)
		{
			// Adding a trailing separator to the root stops a sibling from matching. "c:\data2\a"
			// does not start with "c:\data\", although it starts with "c:\data". The comparison
			// ignores case.
			string root = Path.GetFullPath(baseDir);
			if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
			{
				root += Path.DirectorySeparatorChar;
			}
			return Path.GetFullPath(path).StartsWith(root, StringComparison.OrdinalIgnoreCase);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_video_Click(object sender, EventArgs e)
		{
			openUrl(EncodedStrings.Get(17930));
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Button_about_Click(object sender, EventArgs e)
		{
			关于.FormAbout formAbout = new 关于.FormAbout();
			formAbout.ShowDialog();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public void SetPanel2()
		{
			// panel2 and label1 share the drag and double-click handlers, so the window can be
			// moved or maximized from either one.
			PictureBox[] pictureBoxes = new PictureBox[] { pictureBox_close, pictureBox_max, pictureBox_min, pictureBox_redo, pictureBox_save, pictureBox_undo };
			foreach (PictureBox pictureBox in pictureBoxes)
			{
				pictureBox.MouseEnter += new EventHandler(pictureBox_MouseEnter);
				pictureBox.MouseLeave += new EventHandler(pictureBox_MouseLeave);
			}
			pictureBox_save.Click += new EventHandler(pictureBox_save_Click);
			pictureBox_redo.Click += new EventHandler(pictureBox_redo_Click);
			pictureBox_undo.Click += new EventHandler(pictureBox_undo_Click);
			pictureBox_max.Click += new EventHandler(MaxForm);
			panel2.DoubleClick += new EventHandler(MaxForm);
			label1.DoubleClick += new EventHandler(MaxForm);
			pictureBox_close.Click += new EventHandler(pictureBox_close_Click);
			pictureBox_min.Click += new EventHandler(pictureBox_min_Click);
			panel2.MouseDown += new MouseEventHandler(panel2_MouseDown);
			panel2.MouseMove += new MouseEventHandler(panel2_MouseMove);
			panel2.MouseUp += new MouseEventHandler(panel2_MouseUp);
			label1.MouseDown += new MouseEventHandler(panel2_MouseDown);
			label1.MouseMove += new MouseEventHandler(panel2_MouseMove);
			label1.MouseUp += new MouseEventHandler(panel2_MouseUp);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_close_Click(object sender, EventArgs e)
		{
			// Closing goes through MForm_FormClosing, called with null sender and arguments.
			MForm_FormClosing(null, null);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_min_Click(object sender, EventArgs e)
		{
			WindowState = FormWindowState.Minimized;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void MaxForm(object s, EventArgs e)
		{
			if (WindowState == FormWindowState.Maximized)
			{
				WindowState = FormWindowState.Normal;
				// Restoring also centres the window in the working area: a 1920×1040 area and an
				// 800×600 window give a location of (560, 220).
				this.Location = new System.Drawing.Point(SystemInformation.WorkingArea.Width / 2 - Size.Width / 2, SystemInformation.WorkingArea.Height / 2 - Size.Height / 2);
				return;
			}
			WindowState = FormWindowState.Maximized;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_MouseEnter(object sender, EventArgs e)
		{
			PictureBox pictureBox = sender as PictureBox;
			// The box with the given name gets a reddish hover color, and every other box a bluish
			// one; leaving a box makes it transparent again.
			if (pictureBox.Name == EncodedStrings.Get(17984))
			{
				pictureBox.BackColor = System.Drawing.Color.FromArgb(255, 170, 170);
				return;
			}
			pictureBox.BackColor = System.Drawing.Color.FromArgb(189, 205, 223);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_MouseLeave(object sender, EventArgs e)
		{
			PictureBox pictureBox = sender as PictureBox;
			pictureBox.BackColor = System.Drawing.Color.Transparent;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void pictureBox_save_Click(object sender, EventArgs e)
		{
			SaveFile();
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
				beginMove = true;
				// Screen coordinates are stored, not client ones, so the offsets stay correct
				// while the form itself moves.
				currentXPosition = Control.MousePosition.X;
				currentYPosition = Control.MousePosition.Y;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void panel2_MouseMove(object sender, MouseEventArgs e)
		{
			if (beginMove)
			{
				// The form moves by the mouse's change since the last move. Going from (500,300)
				// to (510,296) moves it 10 right and 4 up; the new position then becomes the
				// reference.
				this.Left = this.Left + (Control.MousePosition.X - currentXPosition);
				this.Top = this.Top + (Control.MousePosition.Y - currentYPosition);
				currentXPosition = Control.MousePosition.X;
				currentYPosition = Control.MousePosition.Y;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void panel2_MouseUp(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				currentXPosition = 0;
				currentYPosition = 0;
				// Releasing the left button ends the drag, so later moves leave the form where it
				// is.
				beginMove = false;
			}
		}
	}
}
