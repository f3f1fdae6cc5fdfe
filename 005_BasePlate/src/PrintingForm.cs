/*
 * A print-preview dialog that draws the entity list through the Editor onto a PrintDocument, with
 * toolbar combos for colour mode, layout, paper, a flag, margins, page count and printer. The
 * constructor fills the combos and restores their indices from Utility.Option. Load attaches the
 * document to the preview and gets non-public PrintPreviewControl members for middle-button
 * panning. Most combo changes save their index back to Utility.Option and invalidate the preview,
 * which reruns PrintPage; PrintPage cuts the minPt–maxPt box into one strip per page, using CS as
 * the strip counter.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Grand;
using Snow;

namespace BasePlate
{
	public class PrintingForm : Form
	{
		/// <summary>
		/// Corners of the drawing-space box that PrintPage divides into strips.
		/// </summary>
		private Point2d minPt;

		private Point2d maxPt;

		private List<Entity> ES;

		private Editor SD;

		private int ColorMode;

		private NumericUpDown numericUpDown;

		private PrinterSettings.PaperSizeCollection PaperSizeS;

		/// <summary>
		/// Zero-based index of the strip the next PrintPage call draws; PrintPage advances it and
		/// resets it to 0 after the last strip.
		/// </summary>
		private int CS;

		/// <summary>
		/// Last mouse position seen by the panning code, set on MouseDown and after each pan step.
		/// </summary>
		private Point MPoint;

		/// <summary>
		/// Reflection handles set in Load and used only by MouseMove to read and move the preview's
		/// scroll position.
		/// </summary>
		private FieldInfo _Position;

		private MethodInfo _SetPositionMethod;

		private IContainer components = null;

		private StatusStrip statusStrip1;

		private ToolStrip toolStrip1;

		private PrintPreviewControl printPreviewControl1;

		private PrintDocument printDocument1;

		private ToolStripComboBox toolStripButton1;

		private ToolStripComboBox toolStripButton2;

		private ToolStripComboBox toolStripButton3;

		private ToolStripComboBox toolStripSplitButton1;

		private ToolStripComboBox toolStripComboBox1;

		private ToolStripComboBox toolStripComboBox2;

		private ToolStripButton toolStripButton4;

		private ToolStripSeparator toolStripSeparator1;

		private ToolStripComboBox toolStripSplitButton2;

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		public PrintingForm(Editor sd, Point2d minpt, Point2d maxpt, List<Entity> es)
		{
			CheckProgram.StartCheck();
			this.InitializeComponent();
			this.minPt = minpt;
			this.maxPt = maxpt;
			this.ES = es;
			this.SD = sd;
			this.ColorMode = 0;
			// The handler is already attached by InitializeComponent, so this assignment raises
			// SelectedIndexChanged, which sets ColorMode.
			this.toolStripButton1.SelectedIndex = (int)Utility.Option[StringTable.Get(26772), StringTable.Get(26780)];
			// The printer matching the document's current PrinterName is selected; if none
			// matches, the index stays -1 and the print button does nothing.
			foreach (string str in PrinterSettings.InstalledPrinters)
			{
				int num = this.toolStripComboBox2.Items.Add(str);
				if (str == this.printDocument1.PrinterSettings.PrinterName)
				{
					this.toolStripComboBox2.SelectedIndex = num;
				}
			}
			this.toolStripButton2.SelectedIndex = (int)Utility.Option[StringTable.Get(26788), StringTable.Get(26796)];
			this.toolStripSplitButton1.SelectedIndex = (int)Utility.Option[StringTable.Get(26804), StringTable.Get(26812)];
			this.toolStripComboBox1.SelectedIndex = (int)Utility.Option[StringTable.Get(26820), StringTable.Get(26828)];
			int num2 = (int)Utility.Option[StringTable.Get(26836), StringTable.Get(26844)];
			// The paper combo has no items until Load, so this guard only assigns indices that
			// fit; Load restores the saved paper again once the list is filled.
			if (num2 < this.toolStripButton3.Items.Count)
			{
				this.toolStripButton3.SelectedIndex = num2;
			}
			// Starts at one page, which also sets the preview to one column through the handler.
			this.toolStripSplitButton2.SelectedIndex = 0;
			this.numericUpDown = new NumericUpDown();
			// Copy count range, read by the print button.
			this.numericUpDown.Maximum = 30;
			this.numericUpDown.Minimum = 1;
			ToolStripControlHost item = new ToolStripControlHost(this.numericUpDown);
			this.toolStrip1.Items.Add(item);
			this.numericUpDown.Width = 100;
			item.ToolTipText = StringTable.Get(26852);
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void PrintingForm_Load(object sender, EventArgs e)
		{
			// Once Document is set, the preview renders by raising PrintPage.
			this.printPreviewControl1.Document = this.printDocument1;
			this.printPreviewControl1.MouseWheel += new MouseEventHandler(this.printPreviewControl1_MouseWheel);
			Type type = typeof(PrintPreviewControl);
			this._Position = type.GetField(StringTable.Get(26864), BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.ExactBinding);
			this._SetPositionMethod = type.GetMethod(StringTable.Get(26884), BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.ExactBinding);
			this.PaperSizeS = this.printDocument1.PrinterSettings.PaperSizes;
			// Papers are added in PaperSizeS order, so a combo index equals a collection index,
			// which the paper handler relies on.
			for (int i = 0; i < this.PaperSizeS.Count; i++)
			{
				this.toolStripButton3.Items.Add(this.PaperSizeS[i].PaperName);
				if (this.PaperSizeS[i].PaperName == StringTable.Get(26934))
				{
					this.printDocument1.DefaultPageSettings.PaperSize = this.PaperSizeS[i];
					this.toolStripButton3.SelectedIndex = i;
				}
			}
			int num2 = (int)Utility.Option[StringTable.Get(26836), StringTable.Get(26844)];
			// A saved index of 0 is not applied, so the default chosen by name in the loop above
			// stays.
			if (num2 > 0 && num2 < this.toolStripButton3.Items.Count)
			{
				this.printDocument1.DefaultPageSettings.PaperSize = this.PaperSizeS[num2];
				this.toolStripButton3.SelectedIndex = num2;
			}
			// Attached only after filling and restoring, so building the list neither saves an
			// option nor changes the paper.
			this.toolStripButton3.SelectedIndexChanged += new EventHandler(this.toolStripButton3_SelectedIndexChanged);
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void printPreviewControl1_Click(object sender, EventArgs e)
		{
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void printPreviewControl1_MouseWheel(object sender, MouseEventArgs e)
		{
			// Zoom stops at 10.0 in and 0.0786 out; each step multiplies by 1.5 or 0.67, so one
			// step can pass a limit, e.g. 8.0 becomes 12.0.
			if (e.Delta > 0 && this.printPreviewControl1.Zoom >= 10.0)
			{
				return;
			}
			if (e.Delta < 0 && this.printPreviewControl1.Zoom <= 0.0786)
			{
				return;
			}
			this.printPreviewControl1.Zoom *= ((e.Delta > 0) ? 1.5 : 0.67);
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void printDocument1_PrintPage(object sender, PrintPageEventArgs e)
		{
			// Strip count, 1 to 6 from the six combo entries.
			int pages = this.toolStripSplitButton2.SelectedIndex + 1;
			Point2d pt = this.minPt;
			Point2d pt2 = this.maxPt;
			// Layout indices 0 and 3 cut the box along X; for X from 0 to 300 and 3 pages, CS = 1
			// gives 100 to 200.
			if (this.toolStripButton2.SelectedIndex == 0 || this.toolStripButton2.SelectedIndex == 3)
			{
				double stripWidth = (this.maxPt.X - this.minPt.X) / (double)pages;
				pt.X = this.minPt.X + stripWidth * (double)this.CS;
				pt2.X = pt.X + stripWidth;
			}
			else
			{
				double stripHeight = (this.maxPt.Y - this.minPt.Y) / (double)pages;
				// Y strips run from the top down; for Y from 0 to 200 and 2 pages, CS = 0 gives
				// 100 to 200 and CS = 1 gives 0 to 100.
				pt.Y = this.maxPt.Y - stripHeight * (double)(this.CS + 1);
				pt2.Y = pt.Y + stripHeight;
			}
			this.SD.PrintingEntity(e.Graphics, this.ES, pt, pt2, e.MarginBounds, this.toolStripSplitButton1.SelectedIndex == 1, this.ColorMode);
			this.CS++;
			if (this.CS < pages)
			{
				e.HasMorePages = true;
				return;
			}
			e.HasMorePages = false;
			// The reset lets each preview refresh or print start again at the first strip.
			this.CS = 0;
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void toolStripButton1_SelectedIndexChanged(object sender, EventArgs e)
		{
			this.ColorMode = this.toolStripButton1.SelectedIndex;
			Utility.Option[StringTable.Get(26942), StringTable.Get(26950)] = this.ColorMode;
			this.printPreviewControl1.InvalidatePreview();
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void toolStripButton2_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Indices 0 and 2 are landscape, so with PrintPage: 0 is landscape with X strips, 1
			// portrait with Y strips, 2 landscape with Y strips, 3 portrait with X strips.
			this.printDocument1.DefaultPageSettings.Landscape = (this.toolStripButton2.SelectedIndex == 0 || this.toolStripButton2.SelectedIndex == 2);
			Utility.Option[StringTable.Get(26958), StringTable.Get(26966)] = this.toolStripButton2.SelectedIndex;
			this.printPreviewControl1.InvalidatePreview();
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void toolStripButton3_SelectedIndexChanged(object sender, EventArgs e)
		{
			this.printDocument1.DefaultPageSettings.PaperSize = this.PaperSizeS[this.toolStripButton3.SelectedIndex];
			Utility.Option[StringTable.Get(26974), StringTable.Get(26982)] = this.toolStripButton3.SelectedIndex;
			this.printPreviewControl1.InvalidatePreview();
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void toolStripSplitButton1_SelectedIndexChanged(object sender, EventArgs e)
		{
			Utility.Option[StringTable.Get(26990), StringTable.Get(26998)] = this.toolStripSplitButton1.SelectedIndex;
			this.printPreviewControl1.InvalidatePreview();
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void toolStripComboBox1_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Margins are in hundredths of an inch: index 0 gives 10, index 9 gives 100.
			int num = (this.toolStripComboBox1.SelectedIndex + 1) * 10;
			this.printDocument1.DefaultPageSettings.Margins = new Margins(num, num, num, num);
			Utility.Option[StringTable.Get(27006), StringTable.Get(27014)] = this.toolStripComboBox1.SelectedIndex;
			this.printPreviewControl1.InvalidatePreview();
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void printPreviewControl1_MouseEnter(object sender, EventArgs e)
		{
			// Focus lets the preview receive MouseWheel events for zooming.
			this.printPreviewControl1.Focus();
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void printPreviewControl1_MouseMove(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Middle)
			{
				// Moving the mouse from (100,100) to (80,100) gives dx = 20, so the position moves
				// 20 right.
				int dx = this.MPoint.X - e.X;
				int dy = this.MPoint.Y - e.Y;
				Point point = (Point)this._Position.GetValue(this.printPreviewControl1);
				this._SetPositionMethod.Invoke(this.printPreviewControl1, new object[]
				{
					new Point(point.X + dx, point.Y + dy)
				});
				// Updating the anchor makes each move apply only its increment.
				this.MPoint = e.Location;
			}
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void printPreviewControl1_MouseDown(object sender, MouseEventArgs e)
		{
			this.MPoint = e.Location;
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void toolStripButton4_Click(object sender, EventArgs e)
		{
			if (this.toolStripComboBox2.SelectedIndex < 0)
			{
				return;
			}
			this.printDocument1.PrinterSettings.Copies = (short)decimal.ToInt16(this.numericUpDown.Value);
			this.printDocument1.PrinterSettings.PrinterName = this.toolStripComboBox2.Items[this.toolStripComboBox2.SelectedIndex].ToString();
			// Mono's preview leaves its own controller on the document, which would print into the
			// preview again.
			this.printDocument1.PrintController = new StandardPrintController();
			this.printDocument1.Print();
			base.Close();
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void toolStripSplitButton2_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Columns match the page count, so all strips show side by side.
			this.printPreviewControl1.Columns = this.toolStripSplitButton2.SelectedIndex + 1;
			this.printPreviewControl1.InvalidatePreview();
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds the toolbar and preview and attaches every handler except the paper combo's,
		/// which Load attaches.
		/// </summary>
		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(PrintingForm));
			this.statusStrip1 = new StatusStrip();
			this.toolStrip1 = new ToolStrip();
			this.toolStripButton4 = new ToolStripButton();
			this.toolStripSeparator1 = new ToolStripSeparator();
			this.toolStripButton1 = new ToolStripComboBox();
			this.toolStripButton2 = new ToolStripComboBox();
			this.toolStripButton3 = new ToolStripComboBox();
			this.toolStripSplitButton1 = new ToolStripComboBox();
			this.toolStripComboBox1 = new ToolStripComboBox();
			this.toolStripSplitButton2 = new ToolStripComboBox();
			this.toolStripComboBox2 = new ToolStripComboBox();
			this.printPreviewControl1 = new PrintPreviewControl();
			this.printDocument1 = new PrintDocument();
			this.toolStrip1.SuspendLayout();
			base.SuspendLayout();
			this.statusStrip1.Location = new Point(0, 577);
			this.statusStrip1.Name = StringTable.Get(27022);
			this.statusStrip1.Size = new Size(959, 22);
			this.statusStrip1.TabIndex = 0;
			this.statusStrip1.Text = StringTable.Get(27050);
			this.toolStrip1.Items.AddRange(new ToolStripItem[]
			{
				this.toolStripButton4,
				this.toolStripSeparator1,
				this.toolStripButton1,
				this.toolStripButton2,
				this.toolStripButton3,
				this.toolStripSplitButton1,
				this.toolStripComboBox1,
				this.toolStripSplitButton2,
				this.toolStripComboBox2
			});
			this.toolStrip1.Location = new Point(0, 0);
			this.toolStrip1.Name = StringTable.Get(27078);
			this.toolStrip1.Size = new Size(959, 25);
			this.toolStrip1.TabIndex = 1;
			this.toolStrip1.Text = StringTable.Get(27102);
			this.toolStripButton4.DisplayStyle = ToolStripItemDisplayStyle.Image;
			this.toolStripButton4.Image = (Image)resources.GetObject(StringTable.Get(27126));
			this.toolStripButton4.ImageTransparentColor = Color.Magenta;
			this.toolStripButton4.Name = StringTable.Get(27174);
			this.toolStripButton4.Size = new Size(23, 22);
			this.toolStripButton4.Text = StringTable.Get(27210);
			this.toolStripButton4.Click += new EventHandler(this.toolStripButton4_Click);
			this.toolStripSeparator1.Name = StringTable.Get(27218);
			this.toolStripSeparator1.Size = new Size(6, 25);
			this.toolStripButton1.DropDownStyle = ComboBoxStyle.DropDownList;
			this.toolStripButton1.Items.AddRange(new object[]
			{
				StringTable.Get(27260),
				StringTable.Get(27268),
				StringTable.Get(27276)
			});
			this.toolStripButton1.Name = StringTable.Get(27284);
			this.toolStripButton1.Size = new Size(75, 25);
			this.toolStripButton1.SelectedIndexChanged += new EventHandler(this.toolStripButton1_SelectedIndexChanged);
			this.toolStripButton2.DropDownStyle = ComboBoxStyle.DropDownList;
			this.toolStripButton2.Items.AddRange(new object[]
			{
				StringTable.Get(27320),
				StringTable.Get(27328),
				StringTable.Get(27336),
				StringTable.Get(27348)
			});
			this.toolStripButton2.Name = StringTable.Get(27360);
			this.toolStripButton2.Size = new Size(75, 25);
			this.toolStripButton2.SelectedIndexChanged += new EventHandler(this.toolStripButton2_SelectedIndexChanged);
			this.toolStripButton3.DropDownStyle = ComboBoxStyle.DropDownList;
			this.toolStripButton3.Name = StringTable.Get(27396);
			this.toolStripButton3.Size = new Size(100, 25);
			this.toolStripSplitButton1.BackColor = SystemColors.Window;
			this.toolStripSplitButton1.DropDownStyle = ComboBoxStyle.DropDownList;
			this.toolStripSplitButton1.Items.AddRange(new object[]
			{
				StringTable.Get(27432),
				StringTable.Get(27442)
			});
			this.toolStripSplitButton1.Name = StringTable.Get(27454);
			this.toolStripSplitButton1.Size = new Size(80, 25);
			this.toolStripSplitButton1.SelectedIndexChanged += new EventHandler(this.toolStripSplitButton1_SelectedIndexChanged);
			this.toolStripComboBox1.DropDownStyle = ComboBoxStyle.DropDownList;
			this.toolStripComboBox1.Items.AddRange(new object[]
			{
				StringTable.Get(27500),
				StringTable.Get(27514),
				StringTable.Get(27528),
				StringTable.Get(27542),
				StringTable.Get(27556),
				StringTable.Get(27570),
				StringTable.Get(27584),
				StringTable.Get(27598),
				StringTable.Get(27612),
				StringTable.Get(27626)
			});
			this.toolStripComboBox1.Name = StringTable.Get(27642);
			this.toolStripComboBox1.Size = new Size(100, 25);
			this.toolStripComboBox1.SelectedIndexChanged += new EventHandler(this.toolStripComboBox1_SelectedIndexChanged);
			this.toolStripSplitButton2.DropDownStyle = ComboBoxStyle.DropDownList;
			this.toolStripSplitButton2.Items.AddRange(new object[]
			{
				StringTable.Get(27682),
				StringTable.Get(27692),
				StringTable.Get(27702),
				StringTable.Get(27712),
				StringTable.Get(27722),
				StringTable.Get(27732)
			});
			this.toolStripSplitButton2.Name = StringTable.Get(27742);
			this.toolStripSplitButton2.Size = new Size(75, 25);
			this.toolStripSplitButton2.SelectedIndexChanged += new EventHandler(this.toolStripSplitButton2_SelectedIndexChanged);
			this.toolStripComboBox2.DropDownStyle = ComboBoxStyle.DropDownList;
			this.toolStripComboBox2.Name = StringTable.Get(27788);
			this.toolStripComboBox2.Size = new Size(250, 25);
			this.printPreviewControl1.Dock = DockStyle.Fill;
			this.printPreviewControl1.Location = new Point(0, 25);
			this.printPreviewControl1.Name = StringTable.Get(27828);
			this.printPreviewControl1.Size = new Size(959, 552);
			this.printPreviewControl1.TabIndex = 2;
			this.printPreviewControl1.Click += new EventHandler(this.printPreviewControl1_Click);
			this.printPreviewControl1.MouseDown += new MouseEventHandler(this.printPreviewControl1_MouseDown);
			this.printPreviewControl1.MouseEnter += new EventHandler(this.printPreviewControl1_MouseEnter);
			this.printPreviewControl1.MouseMove += new MouseEventHandler(this.printPreviewControl1_MouseMove);
			this.printDocument1.PrintPage += new PrintPageEventHandler(this.printDocument1_PrintPage);
			base.AutoScaleDimensions = new SizeF(6f, 12f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.ClientSize = new Size(959, 599);
			base.Controls.Add(this.printPreviewControl1);
			base.Controls.Add(this.toolStrip1);
			base.Controls.Add(this.statusStrip1);
			base.Icon = (Icon)resources.GetObject(StringTable.Get(27872));
			base.MinimizeBox = false;
			base.Name = StringTable.Get(27896);
			base.StartPosition = FormStartPosition.CenterParent;
			this.Text = StringTable.Get(27924);
			base.WindowState = FormWindowState.Maximized;
			base.Load += new EventHandler(this.PrintingForm_Load);
			this.toolStrip1.ResumeLayout(false);
			this.toolStrip1.PerformLayout();
			base.ResumeLayout(false);
			base.PerformLayout();
		}
	}
}
