/*
 * Option enums: EdgeSide for left or right, ClipType for four boolean operations, then join, end,
 * fill-rule and direction styles; only EdgeSide sets explicit values.
 */
using Grand;


namespace Snow
{
    /// <summary>
    /// 边界的一边
    /// </summary>
    enum EdgeSide { esLeft = 0, esRight = 1 };
    
    /// <summary>
    /// 布尔姿态
    /// </summary>
    enum ClipType { ctIntersection, ctUnion, ctDifference, ctXor };

    enum JoinType { jtSquare, jtRound, jtMiter };
    enum EndType { etClosedPolygon, etClosedLine, etOpenButt, etOpenSquare, etOpenRound };
    enum PolyFillType { pftEvenOdd, pftNonZero, pftPositive, pftNegative };
    enum Direction { dRightToLeft, dLeftToRight };
}
