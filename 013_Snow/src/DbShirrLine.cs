/*
 * Stores a line between two 3D points, exposing a getter and a setter method for each end. It
 * overrides only Draw, which passes both points to Geometry.DrawLine.
 */
namespace Snow
{
    internal class DbShirrLine : Entity
    {
        private Grand.Point3d SP;
        private Grand.Point3d EP;

        public DbShirrLine(Grand.Point3d sp, Grand.Point3d ep)
        {
            SP = sp;
            EP = ep;
        }

        public DbShirrLine()
        {
        }

        public Grand.Point3d StartPoint()
        {
            return SP;
        }

        public void StartPoint(Grand.Point3d sp)
        {
            SP = sp;
        }

        public Grand.Point3d EndPoint()
        {
            return EP;
        }

        public void EndPoint(Grand.Point3d sp)
        {
            EP = sp;
        }

        public override void Draw(Geometry e)
        {
            e.DrawLine(SP, EP);
        }
    }
}
