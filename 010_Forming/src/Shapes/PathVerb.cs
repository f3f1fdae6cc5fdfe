namespace Shapes
{
    /// <summary>
    /// Path commands of a GeneralShape; the value indexes PointCounts (1, 1, 2, 3, 0 points).
    /// </summary>
    internal enum PathVerb : byte
    {
        OffsetMoveTo = 0,
        OffsetLineTo = 1,
        /// <summary>Quadratic curve: control point and end.</summary>
        OffsetBezierTo = 2,
        /// <summary>Cubic curve: two control points and end.</summary>
        OffsetBezier = 3,
        OffsetClose = 4,
    }
}
