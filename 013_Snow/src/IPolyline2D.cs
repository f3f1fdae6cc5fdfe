/*
 * Editable 2D polyline: indexed vertices, a closed flag, a width, and a bulge read and written per
 * vertex index.
 */
using Grand;

namespace Snow
{
    public interface IPolyline2D
    {

        int Count { get; }
        bool Colsed { get; set; }
        double Width { get; set; }
        Point2d this[int i] { get; set; }
        double GetBulge(int index);
        void SetBulge(int index, double value);
    }
}
