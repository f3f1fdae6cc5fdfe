using System.Linq;
using System.Windows.Forms;
using Grand;
using Snow;
using Xunit;

namespace Tests.Snow
{
    public class CommandTests
    {
        [Fact]
        public void LineTakesClicksAndTypedOffsets()
        {
            using (var c = new Canvas())
            {
                c.Command("Line");
                c.Click(0, 0);
                c.Click(100, 0);
                c.Type("0,50");
                c.Escape();
                c.Idle();
                var lines = c.EntityS.OfType<AcLine2D>().ToList();
                Assert.Equal(2, lines.Count);
                Assert.Equal(100, lines[0].End.X, 6);
                Assert.Equal(new Point2d(100, 50), lines[1].End);
            }
        }
    }
}
