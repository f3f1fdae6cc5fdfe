/*
 * Checks how GlobalSetup and EssInfo load settings. Lengths are parsed from a JSON array of
 * triples. A building table is read from key/value lines. State values survive a save and a read.
 * InputBox1 gives its result on OK, cancel or close. Collection("Settings") keeps xUnit from
 * running these tests alongside others in that collection, since they change static fields.
 */
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Publics;
using Xunit;

namespace Tests.Publics
{
    [Collection("Settings")]
    public class SettingsTests
    {
        [Fact]
        public void RawLengthsAreReadFromTheGivenText()
        {
            // Each triple is a grade, then the value stored in has_yccd, then the one stored in
            // has_flcd.
            GlobalSetup.SteYuanCaiChangDu("[[\"C12\",\"9000\",\"12000\"],[\"C25\",\"9000\",\"9000\"]]");
            Assert.Equal("9000", GlobalSetup.has_yccd["C12"]);
            Assert.Equal("12000", GlobalSetup.has_flcd["C12"]);
            Assert.Equal(2, GlobalSetup.has_yccd.Count);
        }

        [Fact]
        public void BuildingTableIsReadAsKeyValueLines()
        {
            string dir = Tests.DataTables.Ui.TempDir();
            // gjbPath is static, and the table file name is built from it.
            EssInfo.gjbPath = Path.Combine(dir, "Building");
            // The file name is a hidden string: the protector stand-in's placeholder for it.
            File.WriteAllText(EssInfo.gjbPath + "#464", "1#楼》住宅\n\n无值\n2#楼》车库\n");
            // Each line splits at 》 into key and value. The blank line and the line without a
            // separator are skipped, leaving 2 entries.
            GlobalSetup.donghao_xiangmu();
            Assert.Equal(2, GlobalSetup.has_dh_xm.Count);
            Assert.Equal("车库", GlobalSetup.has_dh_xm["2#楼"]);
        }

        [Fact]
        public void StateFileKeepsItsValues()
        {
            string path = Path.GetTempFileName();
            // Set, save, then clear the fields, so the asserts can only pass if ReadEssInfo
            // restores the values from the file.
            EssInfo.IsFlagged = false;
            EssInfo.Reason = "试用";
            EssInfo.Level = 3;
            EssInfo.Score = 2.5;
            EssInfo.time = 1.5f;
            EssInfo.SaveEssInfo(path);
            EssInfo.Reason = "";
            EssInfo.Level = 0;
            EssInfo.Score = 0;
            EssInfo.time = 0;
            EssInfo.ReadEssInfo(path);
            Assert.Equal("试用", EssInfo.Reason);
            Assert.Equal(3, EssInfo.Level);
            Assert.Equal(2.5, EssInfo.Score);
            Assert.Equal(1.5f, EssInfo.time);
        }

        /// <summary>Types into the box, then presses the named button, or the close box when none is named.</summary>
        private static string Answer(string button, string typed)
        {
            // The handler is set up before ShowInputBox, which returns only once the box has been
            // answered.
            Tests.BasePlate.Ui.OnDialog(box =>
            {
                ((TextBox)Tests.BasePlate.Ui.Get(box, "Input1")).Text = typed;
                if (button == null) box.Close();
                else ((Button)Tests.BasePlate.Ui.Get(box, button)).PerformClick();
            });
            // Returns whatever the box gives for that button.
            return InputBox1.ShowInputBox(10, 20, "编号", "输入编号", "A1");
        }

        [Fact]
        public void InputBoxGivesTheTextOrNothingOnCancel()
        {
            Assert.Equal("KZ3", Answer("OK_Button", "KZ3"));
            // Cancel and the close box both give "" even with text typed, not the typed text or
            // the default "A1".
            Assert.Equal("", Answer("Cancel_Button", "KZ3"));
            Assert.Equal("", Answer(null, "KZ3"));
        }
    }
}
