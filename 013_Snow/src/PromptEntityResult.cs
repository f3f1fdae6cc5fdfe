/*
 * Result of a single-entity prompt, exposing read-only the picked entity, the click converted to a
 * model point and the raw screen click; Result_SelectEntity fills the internal fields when a click
 * hits an entity.
 */
namespace Snow
{
    using System.Drawing;
    using System.Threading;
    using Grand;

    public class PromptEntityResult : PromptResult
    {
        internal Point3d my_Point;
        internal System.Drawing.Point my_FPoint;
        internal Entity EN;

        internal PromptEntityResult(AutoResetEvent e) : base(e)
        {
        }

        public Entity Value
        {
            get
            {
                return this.EN;
            }
        }

        public Point3d Point
        {
            get
            {
                return this.my_Point;
            }
        }

        public System.Drawing.Point FPoint
        {
            get
            {
                return this.my_FPoint;
            }
        }
    }
}
