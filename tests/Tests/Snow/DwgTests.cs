/*
 * Checks that drawings are read and written through Canvas.OpenDwg, SaveDWG and CadReader. A DXF
 * text laid out like another program's output must load with its layers, colours, bulge and text,
 * and must survive a save and a reopen. Drawn entities keep their layer and colour, and hidden
 * ones are left out. Files that are not drawings are refused. The version conversion command is
 * driven through its own dialogs by a timer and must write a copy.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Grand;
using Snow;
using WW.Cad.IO;
using Xunit;

namespace Tests.Snow
{
    /// <summary>Opening and saving drawings through the DXF library stand-in.</summary>
    public class DwgTests
    {
        // Written the way other CAD programs write DXF: a red layer, a polyline with a bulge
        // on it, a text and a green line on layer 0.
        const string Plan = @"  0
SECTION
  2
HEADER
  9
$ACADVER
  1
AC1015
  0
ENDSEC
  0
SECTION
  2
TABLES
  0
TABLE
  2
LAYER
 70
1
  0
LAYER
  2
REBAR
 70
0
 62
1
  6
CONTINUOUS
  0
ENDTAB
  0
ENDSEC
  0
SECTION
  2
ENTITIES
  0
LWPOLYLINE
  8
REBAR
 90
3
 70
0
 10
0.0
 20
0.0
 42
0.5
 10
1000.0
 20
0.0
 10
1000.0
 20
500.0
  0
TEXT
  8
REBAR
 10
100.0
 20
600.0
 30
0.0
 40
250.0
  1
2%%13225
 50
90.0
  0
LINE
  8
0
 62
3
 10
0.0
 20
-100.0
 30
0.0
 11
1000.0
 21
-100.0
 31
0.0
  0
ENDSEC
  0
EOF
";

        /// <summary>
        /// Gives a path in the tests' temp folder. With text, the file is written first; without
        /// it, the path is left for the code under test to create.
        /// </summary>
        static string Temp(string name, string text = null)
        {
            string path = Path.Combine(Tests.DataTables.Ui.TempDir(), name);
            if (text != null) File.WriteAllText(path, text);
            return path;
        }

        /// <summary>
        /// Expects exactly the three entities of Plan, in file order. The polyline has no colour
        /// group of its own and takes red from its layer. The 90 in the text's angle group is read
        /// as π/2. The line on layer 0 comes back with an empty layer name and its own colour.
        /// </summary>
        static void AssertPlan(SnowDraw c)
        {
            var es = c.ToList();
            Assert.Equal(3, es.Count);
            var pl = Assert.IsType<DbPolyline>(es[0]);
            Assert.Equal(3, pl.Count);
            Assert.Equal(0.5, pl.GetBulge(0), 9);
            Assert.Equal("REBAR", pl.Layer);
            Assert.Equal(Color.Red.ToArgb(), pl.Color.ToArgb());
            var t = Assert.IsType<DbText>(es[1]);
            Assert.Equal("2%%13225", t.Text);
            Assert.Equal(Math.PI / 2, t.Angle, 9);
            var l = Assert.IsType<DbLine>(es[2]);
            Assert.Equal("", l.Layer);
            Assert.Equal(Color.Lime.ToArgb(), l.Color.ToArgb());
        }

        [Fact]
        public void OpensAForeignDxfAndSavesItBack()
        {
            string saved = Temp("saved.dxf");
            using (var c = new Canvas())
            {
                // A deletion made before the opening is not undone into the opened drawing.
                c.AddEntity(new AcLine2D(new Point2d(0, 0), new Point2d(50, 0)));
                c.Draw();
                c.Pick(25, 0);
                c.Key(Keys.Delete);
                Assert.True(c.OpenDwg(Temp("plan.dxf", Plan)));
                // If undo reached back past the opening, the deleted line would return and the
                // count of three would fail.
                c.PushRecord();
                AssertPlan(c);
                c.SaveDWG(saved);
            }
            // A fresh canvas reopening the saved file must see the same plan, so the save kept
            // layers, colours, bulge and text.
            using (var c = new Canvas())
            {
                Assert.True(c.OpenDwg(saved));
                AssertPlan(c);
            }
        }

        [Fact]
        public void SavesDrawnEntitiesWithLayersAndColours()
        {
            string path = Temp("drawing.dwg");
            using (var c = new Canvas())
            {
                c.AddEntity(new AcLine2D(new Point2d(0, 0), new Point2d(100, 0)) { Color = Color.Blue, Layer = "A" });
                c.AddEntity(new AcText("C25", new Point3d(0, 50, 0), 100));
                // The hidden line is not written, so only two entities come back.
                c.AddEntity(new AcLine2D(new Point2d(0, 0), new Point2d(0, 100)) { Hidden = true });
                c.SaveDWG(path);
            }
            using (var c = new Canvas())
            {
                Assert.True(c.OpenDwg(path));
                var es = c.ToList();
                Assert.Equal(2, es.Count);
                var l = Assert.IsType<DbLine>(es[0]);
                Assert.Equal("A", l.Layer);
                Assert.Equal(Color.Blue.ToArgb(), l.Color.ToArgb());
                Assert.Equal(new Point3d(100, 0, 0), l.EndPoint());
                Assert.Equal("C25", Assert.IsType<DbText>(es[1]).Text);
            }
        }

        [Fact]
        public void RefusesFilesThatAreNotDrawings()
        {
            using (var c = new Canvas())
            {
                c.AddEntity(new AcLine2D(new Point2d(0, 0), new Point2d(100, 0)));
                // Text that is not a drawing makes OpenDwg return false and leaves the canvas's
                // line in place.
                Assert.False(c.OpenDwg(Temp("notes.dxf", "shopping list\nmilk\n")));
                Assert.Single(c.ToList());
            }
            string dwg = Temp("real.dwg");
            // A header code padded to 32 bytes is enough for CadReader to reject the file with a
            // message naming binary DWG.
            var bytes = new byte[32];
            System.Text.Encoding.ASCII.GetBytes("AC1032").CopyTo(bytes, 0);
            File.WriteAllBytes(dwg, bytes);
            var e = Assert.Throws<DxfException>(() => CadReader.Read(dwg));
            Assert.Contains("binary DWG", e.Message);
        }

        [Fact]
        public void VersionConversionWritesAnOlderCopy()
        {
            string path = Temp("plan.dxf", Plan.Replace("AC1015", "AC1032"));
            // The plan is relabelled with another version code, and the conversion must write its
            // copy beside it under the name built here.
            string copy = Path.Combine(Path.GetDirectoryName(path), "plan(\u8f6c\u6362).dwg");
            string said = null;
            MonoDialogs.ForgetLastFolder();
            // A Windows Forms timer ticks on the UI thread's message loop, which keeps running
            // while VersionConversion shows its modal dialogs, so the dialogs can be answered from
            // this handler.
            var timer = new Timer { Interval = 100 };
            // Answers the program's open dialog with the file, and reads and closes its message.
            timer.Tick += (s, a) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                {
                    // The exact ComboBox type and the lack of "*" tell the file-name box apart
                    // from the file-type filter.
                    var box = All(f).OfType<ComboBox>().FirstOrDefault(b => b.GetType() == typeof(ComboBox) && !b.Text.Contains("*"));
                    var open = All(f).OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "Open");
                    if (box != null && open != null)
                    {
                        box.Text = path;
                        open.PerformClick();
                    }
                    else if (f.GetType().Name.Contains("MessageBox"))
                    {
                        // The message text is kept so that a failed File.Exists assertion shows
                        // what the program said.
                        said = string.Join(" ", All(f).Select(x => x.Text)) + f.Text;
                        f.Close();
                    }
                }
            };
            timer.Start();
            SnowDraw.VersionConversion();
            timer.Stop();
            Assert.True(File.Exists(copy), said);
            // Reading the written copy back, its header must report Dxf21.
            Assert.Equal(WW.Cad.Model.DxfVersion.Dxf21, CadReader.Read(copy).Header.AcadVersion);
        }

        static System.Collections.Generic.IEnumerable<Control> All(Control c) => Tests.DataTables.ModalReplies.All(c);
    }
}
