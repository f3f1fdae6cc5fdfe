/*
 * Base path sink whose members are all virtual and do nothing, with CurrentPoint returning a
 * default point, so subclasses override only the calls they use.
 */
using Grand;

namespace Rain
{
    class IShape
    {
        internal virtual Point2d CurrentPoint
        {
            get
            {
                return new Point2d();
            }
        }

        internal virtual void MoveTo(Point2d pt)
        {
        }
        internal virtual void LineTo(Point2d pt)
        {
        }
        internal virtual void CubicTo(Point2d p1, Point2d p2, Point2d p3)
        {
        }
        internal virtual void MovePen(Point2d pt)
        {
        }

        internal virtual void Append(IShape gpath, bool connect)
        {
        }
    }
}
