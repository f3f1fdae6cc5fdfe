/*
 * Wraps an entity being dragged: the constructor hides it and records the start point, and Draw
 * paints a moved copy offset by the cursor's distance from that point.
 */
namespace Snow
{
    using Grand;
    using System.Drawing;

    internal class DragEntity
    {
        internal Entity entity;
        internal Point3d Point;

        internal DragEntity(Entity e, Point3d pt)
        {
            this.Point = pt;
            this.entity = e;
            this.entity.Hidden = true;
        }

        internal virtual void Draw(Geometry g, Point3d pt)
        {
            Entity e = this.entity.Copy();
            Vector3d vvv = pt - Point;
            (e as IDrag).Drag(vvv);
            g.SetColor(e.Color);
            e.Draw(g);
        }
    }
}
