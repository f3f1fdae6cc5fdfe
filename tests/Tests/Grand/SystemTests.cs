/*
 * Checks two platform helpers. API.FileOccupy reports false for an existing file that can be
 * opened for writing and true for a missing path or a directory. GDI.MeasureString wraps text when
 * a width is given.
 */
using System.Drawing;
using System.IO;
using Grand;
using Xunit;

namespace Tests.Grand
{
    public class SystemTests
    {
        [Fact]
        public void FileOccupyTellsWhetherAFileOpensForWriting()
        {
            var path = Path.GetTempFileName();
            Assert.False(API.FileOccupy(path));
            File.Delete(path);
            // The file no longer exists, yet the answer is true, so the check reports "cannot open
            // for writing", not only "in use".
            Assert.True(API.FileOccupy(path));
            Assert.True(API.FileOccupy(Path.GetTempPath()));
        }

        [Fact]
        public void MeasureStringWrapsAtTheWidth()
        {
            using (var font = new Font(FontFamily.GenericSansSerif, 12))
            {
                var one = GDI.MeasureString("钢筋 rebar", font);
                Assert.True(one.Width > 20 && one.Height > 10);
                // The width is only 5 px more than one copy needs, so three copies must wrap,
                // making the text more than 1.5 lines tall.
                var two = GDI.MeasureString("钢筋 rebar 钢筋 rebar 钢筋 rebar", font, (int)one.Width + 5);
                Assert.True(two.Height > one.Height * 1.5);
            }
        }
    }
}
