/*
 * Straight 2D segment defined only by its settable start and end points.
 */
using Grand;

namespace Snow
{
    public interface ISegment2D
    {
        Point2d Start { get; set; }
        Point2d End { get; set; }

    }
}
