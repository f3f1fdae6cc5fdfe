namespace Forming
{
    /// <summary>
    /// Relation codes of Boundf.Intersect: 0 apart, 1 wholly inside the box, 2 touching or crossing.
    /// </summary>
    public static class SEGMENT_INTERS
    {
        public const int INTERSECT = 2;
    }
}
