/*
 * Text entity contract: content, insertion point, height, angle, X scale, numeric alignment code,
 * and a 2D midpoint query.
 */
using Grand;

namespace Snow
{
    public interface IText
    {
        string Text { get; set; }
        Point3d Point { get; set; }
        double Height { get; set; }
        double Angle { get; set; }

        double Xscale { get; set; }
        int Alignment { get; set; }

        Point2d MidPoint();


    }
}
