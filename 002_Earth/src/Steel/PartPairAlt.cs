using Grand;

namespace Earth.Steel
{
    /// <summary>
    /// A grade and a diameter taken together, as CountedItem.AltPair gives them.
    /// </summary>
    public struct PartPairAlt
    {
        public JB FirstPart;
        public ZJ SecondPart;

        public PartPairAlt(JB first, ZJ second)
        {
            FirstPart = first;
            SecondPart = second;
        }
    }
}
