/*
 * Checks the notation parsers by kind. Each theory row names a parser, the text to read, and
 * either the printed form expected or null when the text must be refused. Parse sends the kind
 * through one switch to that parser's Extract, passing the text by reference, and prints what
 * comes back. The fact checks how CountedItem.Explode turns counted items into one pair per piece.
 */
using System.Collections.Generic;
using Earth.Beam;
using Earth.Steel;
using Xunit;

namespace Tests.Earth
{
    public class NotationTests
    {
        /// <summary>
        /// A null in the last column means Extract returned null. The empty string for "3WB" means
        /// an item was read but prints as nothing.
        /// </summary>
        [Theory]
        [InlineData("BarSpec", "4C25/2@3", "C25C4+2@3")]
        [InlineData("BarSpec", "B2:20", "A20C2@2")]
        [InlineData("BarSpec", "abc", null)]
        [InlineData("JieMian", "300x600+500", "300*600+500")]
        [InlineData("JieMian", "250*500", "250*500")]
        [InlineData("JieMian", "abc", null)]
        [InlineData("BeamJin", "B4C25/2;", "B|4C25/2;")]
        [InlineData("BeamJin", "|Z 2C22,4C25", "Z|2C22,4C25")]
        [InlineData("BeamJin", "xyz", null)]
        [InlineData("Marker", "2UAⅡ12R300", "UA12R300")]
        [InlineData("Marker", "，bⅢ20", "UB20R0")]
        [InlineData("Marker", "U12R3", null)]
        [InlineData("SlotEntry", "12g*R10", "12A10 flagged")]
        [InlineData("SlotEntry", "3gs p 8", "3A8")]
        [InlineData("SlotEntry", "5g16", "5A16")]
        [InlineData("SlotEntry", "12A10", null)]
        [InlineData("SlotCode", "YLA12AⅡ15", "YL12A15")]
        [InlineData("SlotCode", "NL12A BⅢ20", "L12B20")]
        [InlineData("SlotCode", "L AⅡ15", null)]
        [InlineData("CountedItem", "3WB", "")]
        [InlineData("CountedItem", "x", null)]
        public void NotationParsesAndPrints(string kind, string text, string printed)
        {
            Assert.Equal(printed, Parse(kind, text));
        }

        static string Parse(string kind, string v)
        {
            switch (kind)
            {
                case "BarSpec": return BarSpec.Extract(ref v)?.ToString();
                case "JieMian": return JieMian.Extract(ref v)?.ToString();
                // BeamJin is read with false as its second argument and printed as bracket and
                // data joined by a bar. So "|Z 2C22,4C25" must give bracket Z and data 2C22,4C25.
                case "BeamJin": return BeamJin.Extract(ref v, false) is BeamJinFormat f ? f.Bracket + "|" + f.Data : null;
                case "Marker": return Marker.Extract(ref v)?.ToString();
                // A flagged entry gets " flagged" appended, which tells "12g*R10" apart from a
                // plain 12A10.
                case "SlotEntry": return SlotEntry.Extract(ref v) is SlotEntry e ? e + (e.IsFlagged ? " flagged" : "") : null;
                case "SlotCode": return SlotCode.Extract(ref v)?.ToString();
                // Any kind not matched above falls to the default, which here is only CountedItem.
                default: return CountedItem.Extract(ref v)?.ToString();
            }
        }

        [Fact]
        public void CountedItemExplodesOnePairPerPiece()
        {
            Assert.Equal(3, CountedItem.Explode("2HA1WB").Length);
            // Counts 2, 0 and 1 give B20 twice, nothing for the zero-count A8, and C25 once, in
            // list order.
            var pairs = CountedItem.Explode(new List<CountedItem> { new CountedItem(2, 'B', 20), new CountedItem(0, 'A', 8), new CountedItem(1, 'C', 25) });
            Assert.Equal(new[] { "B20", "B20", "C25" }, System.Array.ConvertAll(pairs, p => p.ToString()));
            // A list whose only item has count zero gives null, not an empty array.
            Assert.Null(CountedItem.Explode(new List<CountedItem> { new CountedItem(0, 'A', 8) }));
        }
    }
}
