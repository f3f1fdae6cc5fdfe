/*
 * Writes an int, a Color and a BVal string into an OptionFile under section and key pairs, saves,
 * and reads them back through a new OptionFile on the same path. The values must survive, and a
 * key never written must read as 0 when cast to int.
 */
using System.Drawing;
using System.IO;
using Snow;
using Xunit;

namespace Tests.Snow
{
    public class SettingsTests
    {
        [Fact]
        public void OptionsSurviveSaveAndMissingOnesReadAsZero()
        {
            // GetTempFileName creates an empty file, so the first OptionFile starts with no stored
            // options.
            string path = Path.GetTempFileName();
            var o = new OptionFile(path);
            o["用户设置", "SELEBOX"] = 8;
            o["用户设置", "CURSORCOLOR"] = Color.FromArgb(255, 200, 0);
            o["墙钢筋图", "备注"] = (BVal)"C25 混凝土";
            o.Save();
            var back = new OptionFile(path);
            Assert.Equal(8, (int)back["用户设置", "SELEBOX"]);
            Assert.Equal(Color.FromArgb(255, 200, 0).ToArgb(), ((Color)back["用户设置", "CURSORCOLOR"]).ToArgb());
            Assert.Equal("C25 混凝土", back["墙钢筋图", "备注"].ToString());
            Assert.Equal(0, (int)back["图形选项", "自动保存时间"]);
        }
    }
}
