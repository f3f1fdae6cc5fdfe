/*
 * Runs the main window EForm's file, edit, print, about and start-up jobs through its ribbon and
 * catalogue. The tests reach non-public members by name through Ui.Get and Ui.Call. The internal
 * helpers are shared with RebarTests: Temp names a fresh temporary file, NewDrawing adds a drawing
 * from the catalogue's context menu and opens its tab, and Line draws with the Line command.
 * Dialogs are answered by handlers registered with Ui.OnDialog before the ribbon click that shows
 * them. The print and start-up tests rely on outside programs launched through Run.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using BasePlate;
using EControls;
using Grand;
using Snow;
using Xunit;

namespace Tests.BasePlate
{
    /// <summary>The program's window jobs, tried in EForm behind the licence gate.</summary>
    [Collection("WinForms")]
    public class ShellTests
    {
        internal static string Temp(string ext)
        {
            // The 32-digit hexadecimal GUID makes each call a new name; no file is created here.
            return Path.Combine(Path.GetTempPath(), "bp_" + Guid.NewGuid().ToString("N") + ext);
        }

        internal static TreeView Tree(EForm f)
        {
            // The tree is taken to be the catalogue's first child control.
            return (TreeView)((FileCatalog)Ui.Get(f, "FileCatalog")).Controls[0];
        }

        internal static void OpenNode(EForm f, int i)
        {
            var tree = Tree(f);
            // The catalogue opens a drawing on a double click, so its handler is called directly
            // with a left double click on node i.
            Ui.Call(tree, "OnNodeMouseDoubleClick", new TreeNodeMouseClickEventArgs(tree.Nodes[i], MouseButtons.Left, 2, 0, 0));
            Ui.Pump(50);
        }

        internal static DrawForm Current(EForm f)
        {
            // The cast throws if the active MDI child is not a DrawForm, as with the CAD outline
            // window.
            return (DrawForm)((EFormMDI)Ui.Get(f, "eFormMDI1")).CurrentForm;
        }

        /// <summary>新建图纸 in the catalogue, then opens the new drawing's tab.</summary>
        internal static SnowDraw NewDrawing(EForm f)
        {
            // The context menu's first item adds a drawing, which is appended as the last node.
            Tree(f).ContextMenuStrip.Items[0].PerformClick();
            OpenNode(f, Tree(f).Nodes.Count - 1);
            return Current(f).Current_SnowDraw;
        }

        internal static void Line(SnowDraw d, double x1, double y1, double x2, double y2)
        {
            // The line is drawn between the two clicks, and Done ends the command.
            d.Command("Line");
            Ui.Click(d, x1, y1);
            Ui.Click(d, x2, y2);
            Ui.Done(d);
            Ui.Idle(d);
        }

        [Fact]
        public void ProjectOfSeveralDrawingsIsSavedReopenedAndListedAsRecent()
        {
            var path = Temp(".JCS");
            using (var f = Ui.Form())
            {
                NewDrawing(f);
                var d = NewDrawing(f);
                Line(d, 0, 0, 200, 100);
                // Answers the save dialog with the temporary path.
                Ui.OnDialog(Ui.File(path));
                Ui.Ribbon(f, "保存文件");
                Assert.True(File.Exists(path));
                // The recent files are kept in one setting, separated by the character 0x05.
                Assert.Contains(path, global::BasePlate.Properties.Settings.Default.Path.Split('\x05'));
            }
            using (var f = Ui.Form())
            {
                // The recent file, under 打开文件, opens the project again.
                var open = (RibbonButton)Ui.Get(f, "Button_OpenFile");
                // The recent entries sit in the drop-down of the open button and end with the
                // file's name.
                var recent = open.DropDownItems.Last(i => i.Text.EndsWith(Path.GetFileName(path)));
                Ui.Call(recent, "PerformClick");
                // The drawings come back in the order they were made, under their default names.
                Assert.Equal(new[] { "图纸1", "图纸2" }, Tree(f).Nodes.Cast<TreeNode>().Select(n => n.Text));
                OpenNode(f, 1);
                var line = Assert.Single(Current(f).Current_SnowDraw.EntityS.OfType<AcLine2D>());
                Assert.True((line.End - new Point2d(200, 100)).Length() < 1);
                Assert.Contains(Path.GetFileName(path), f.Text);
            }
        }

        [Fact]
        public void AFileThatIsNoProjectIsRefusedAndLeavesAnEmptyProject()
        {
            var path = Temp(".JCS");
            // Plain text saved with the project's extension, so it passes the file dialog but not
            // the loader.
            File.WriteAllText(path, "not a project");
            using (var f = Ui.Form())
            {
                NewDrawing(f);
                string shown = null;
                // The first handler answers the file dialog and the second records and closes the
                // refusal message.
                Ui.OnDialog(Ui.File(path), d => { shown = Ui.Texts(d); d.Close(); });
                Ui.Ribbon(f, "打开文件");
                Assert.Contains("不是工程文件", shown);
                Assert.Empty(((EProject)Ui.Get(f, "project")).DrawingS);
                // The catalogue adds to the new project.
                NewDrawing(f);
                Assert.Single(((EProject)Ui.Get(f, "project")).DrawingS);
            }
        }
    
        [Fact]
        public void AutosaveTimerWritesTheProject()
        {
            var path = Temp(".JCS");
            using (var f = Ui.Form())
            {
                var d = NewDrawing(f);
                Line(d, 0, 0, 100, 0);
                Ui.OnDialog(Ui.File(path));
                Ui.Ribbon(f, "保存文件");
                // This second line is drawn after the save, so only the timer can put it in the
                // file.
                Line(d, 0, 50, 100, 50);
                // The tick's dialog saves by itself when nobody answers it.
                var timer = (Timer)Ui.Get(f, "timer1");
                // One tick is run at once through the timer's handler instead of waiting for the
                // interval.
                Ui.Call(timer, "OnTick", EventArgs.Empty);
                Assert.True(File.Exists(path + ".bak"));
                var p = new EProject();
                p.OpenFile(path);
                // Two entities in the reopened file show that the tick wrote the later line as
                // well.
                Assert.Equal(2, p.DrawingS[0].EntityS.Count);
                Assert.True(timer.Enabled);
            }
        }

        [Fact]
        public void DrawingSavedAsCadIsOpenedAndSplitIntoNewDrawings()
        {
            var dwg = Temp(".dwg");
            using (var f = Ui.Form())
            {
                var d = NewDrawing(f);
                Line(d, 0, 0, 100, 0);
                Line(d, 0, 200, 100, 200);
                Ui.OnDialog(Ui.File(dwg));
                Ui.Ribbon(f, "另存为CAD图");
                // The saved file is text that contains an ENTITIES section.
                Assert.Contains("ENTITIES", File.ReadAllText(dwg));

                Ui.OnDialog(Ui.File(dwg));
                Ui.Ribbon(f, "打开CAD图");
                var cad = (Form)((EFormMDI)Ui.Get(f, "eFormMDI1")).CurrentForm;
                Assert.Equal("轮廓分割", cad.Text);
                var c = (SnowDraw)Ui.Get(cad, "GetSnowDraw2");
                Assert.Equal(2, c.EntityS.Count);
                // 分割: the picked outline becomes a drawing of its own.
                ((ToolStrip)cad.Controls.OfType<ToolStrip>().First()).Items[1].PerformClick();
                // The click picks the upper line at y = 200.
                Ui.Click(c, 50, 200);
                Ui.Done(c);
                Ui.Idle(c);
                Assert.Equal(2, Tree(f).Nodes.Count);
                OpenNode(f, 1);
                var line = Assert.Single(Current(f).Current_SnowDraw.EntityS);
                // The new drawing holds only the picked line, still at height 200.
                Assert.True(Math.Abs(((ISegment2D)line).Start.Y - 200) < 1);
            }
        }

        [Fact]
        public void UndoAndRedoReachTheCurrentDrawing()
        {
            using (var f = Ui.Form())
            {
                var d = NewDrawing(f);
                Line(d, 0, 0, 100, 0);
                Ui.Ribbon(f, "撤销");
                Assert.Empty(d.EntityS);
                Ui.Ribbon(f, "恢复");
                Assert.Single(d.EntityS);
            }
        }

        [Fact]
        public void EntitiesAreCopiedToAnotherDrawingThroughTheClipboard()
        {
            using (var f = Ui.Form())
            {
                var d1 = NewDrawing(f);
                Line(d1, 0, 0, 100, 0);
                Ui.Pick(d1, 50, 0);
                Assert.Single(d1.SeleEntityS);
                Ui.Ribbon(f, "复制");
                var d2 = NewDrawing(f);
                Ui.Ribbon(f, "粘贴");
                // The click places the copy with its start on the clicked point, keeping its 100
                // length.
                Ui.Click(d2, 300, 300);
                var line = Assert.Single(d2.EntityS.OfType<AcLine2D>());
                Assert.True((line.Start - new Point2d(300, 300)).Length() < 1);
                Assert.True((line.End - new Point2d(400, 300)).Length() < 1);
            }
        }

        [Fact]
        public void PrintPreviewRendersThePickedAreaOnTheChosenPagesAndPrints()
        {
            // The PDF printer .ci/run sets up (Debian's cups-pdf) stands in for the device.
            Environment.SetEnvironmentVariable("PRINTER", "PDF");
            var pdfs = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF");
            // Only PDF files written after this time count as this test's output.
            var start = DateTime.UtcNow;
            using (var f = Ui.Form())
            {
                var d = NewDrawing(f);
                Line(d, 0, 0, 300, 150);
                int pages = 0;
                Ui.OnDialog(p =>
                {
                    try
                    {
                        var doc = (System.Drawing.Printing.PrintDocument)Ui.Get(p, "printDocument1");
                        // Counts pages drawn for the preview and for the print alike.
                        doc.PrintPage += (s, e) => pages++;
                        ((ToolStripComboBox)Ui.Get(p, "toolStripSplitButton2")).SelectedIndex = 2;
                        Ui.Until(() => pages >= 3, "preview pages");
                        ((ToolStripButton)Ui.Get(p, "toolStripButton4")).PerformClick();
                    }
                    finally
                    {
                        // The preview is closed even when a step fails, so the modal loop ends and
                        // the test goes on.
                        p.Close();
                    }
                });
                Ui.Ribbon(f, "打印");
                Ui.Click(d, -50, -50);
                // The two corners pick an area around the line from (0,0) to (300,150).
                Ui.Click(d, 350, 200);
                Ui.Idle(d);
                Assert.Null(Ui.Thrown);
                // Three preview pages plus three printed ones give at least 6.
                Assert.True(pages >= 6);
            }
            string pdf = null;
            // A PDF counts as done once it ends with %%EOF; files left by earlier runs are older
            // than start.
            Ui.Until(() => Directory.Exists(pdfs) && (pdf = Directory.GetFiles(pdfs).FirstOrDefault(p => File.GetLastWriteTimeUtc(p) > start && File.ReadAllText(p).TrimEnd().EndsWith("%%EOF"))) != null, "printed file");
            // Each of the three pages shows its third of the line.
            var png = Temp("");
            // Each page becomes its own PNG at 30 dpi, named from the prefix png.
            Run("pdftoppm", "-r 30 -png \"" + pdf + "\" " + png);
            var printed = Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(png) + "*");
            Assert.Equal(3, printed.Length);
            foreach (var page in printed)
            {
                using (var b = new System.Drawing.Bitmap(page))
                    Assert.Contains(Enumerable.Range(0, b.Width * b.Height), i => b.GetPixel(i % b.Width, i / b.Width).GetBrightness() < 0.9);
                File.Delete(page);
            }
        }

        [Fact]
        public void CatalogueOpensDrawingsAsTabsAndThePropertyGridShowsTheSelection()
        {
            using (var f = Ui.Form())
            {
                var d1 = NewDrawing(f);
                NewDrawing(f);
                OpenNode(f, 0);
                Assert.Same(d1, Current(f).Current_SnowDraw);
                var grid = (PropertyGrid)Ui.Get(f, "PropertyGrid");
                Line(d1, 0, 0, 100, 0);
                Ui.Pick(d1, 50, 0);
                Assert.IsType<AcLine2D>(grid.SelectedObject);
                Tree(f).SelectedNode = Tree(f).Nodes[1];
                // Selecting a catalogue node puts its Drawing into the grid in place of the
                // selected line.
                Assert.Equal("图纸2", ((Drawing)grid.SelectedObject).Name);
            }
        }

        [Fact]
        public void AboutShowsTheProgram()
        {
            using (var f = Ui.Form())
            {
                string shown = null;
                Ui.OnDialog(d => { shown = Ui.Texts(d); d.Close(); });
                // The about box's text is recorded and the box closed by the handler registered
                // above.
                Ui.Ribbon(f, "关于模板");
                Assert.StartsWith("关于软件", shown);
            }
        }

        internal static string Run(string file, string args)
        {
            var p = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(file, args) { UseShellExecute = false, RedirectStandardOutput = true, StandardOutputEncoding = System.Text.Encoding.UTF8 });
            // The output is read to its end before WaitForExit, so a full pipe cannot block the
            // child process.
            var o = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            return o.Trim();
        }

        [Fact]
        public void StartShowsTheLicenceRefusalAndExits()
        {
            var exe = Path.Combine(Path.GetDirectoryName(typeof(EForm).Assembly.Location), "BasePlate.exe");
            // Starts the program as a separate process under mono, in its own folder.
            var start = new System.Diagnostics.ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, WorkingDirectory = Path.GetDirectoryName(exe) };
            using (var p = System.Diagnostics.Process.Start(start))
            {
                // The refusal is a message box titled with the program's name ("S-E夹角板" and the
                // version); OK ends the program.
                try
                {
                    // timeout stops the wait after 30 seconds. xdotool prints a window id once a
                    // visible window named like ^S-E appears, so empty output means none was
                    // found.
                    Assert.NotEqual("", Run("timeout", "30 xdotool search --sync --onlyvisible --name ^S-E"));
                    // Return presses the message box's OK button.
                    Run("xdotool", "key Return");
                    Assert.True(p.WaitForExit(20000));
                    Assert.Equal(0, p.ExitCode);
                }
                finally
                {
                    // The process is killed if it is still running after a failed step, so no
                    // window is left behind.
                    if (!p.HasExited) p.Kill();
                }
            }
        }
}
}
