/*
 * Base for the previews passed to Editor.GetPoint; subclasses draw for each cursor point in
 * WorldDraw.
 */
namespace Snow
{
    using Grand;

    public abstract class DrawJig
    {
        internal Point3d? FindPoint;

        public DrawJig()
        {
            this.FindPoint = null;
        }

        public DrawJig(Point3d? pt)
        {
            this.FindPoint = null;
            this.FindPoint = pt;
        }

        public abstract void WorldDraw(Point3d pt, Geometry g);
    }
}
