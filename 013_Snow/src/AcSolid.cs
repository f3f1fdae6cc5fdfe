/*
 * Wraps a Bod.Solid and forwards drawing and transformation to it; a solid is made either as a
 * cuboid of given sizes or as the union of two others.
 */
using System.Linq;
using Grand;

namespace Snow
{
    public class AcSolid : Entity
    {
        Bod.Solid mSolid;

        public AcSolid()
        {
        }
        public AcSolid(double x, double y, double z)
        {
            mSolid = Bod.Solid.Cuboid(x, y, z);
        }

        public override void Draw(Geometry g)
        {
            mSolid.Draw(g);
        }
        public override void Transform(Matrax3d m)
        {
            mSolid.Transform(m);
        }
        public static AcSolid Union(AcSolid a, AcSolid b)
        {
            var c = Bod.Solid.Union(a.mSolid, b.mSolid);
            // No AcSolid is created when Bod.Solid.Union returns null.
            if (c == null)
                return null;
            return new AcSolid() { mSolid = c };
        }
    }
}
