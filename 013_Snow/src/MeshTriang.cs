/*
 * Holds three mesh points as one triangle, kept in the order the constructor receives them.
 */
namespace Snow
{
    public struct MeshTriang
    {
        public IMeshPoint P0;
        public IMeshPoint P1;
        public IMeshPoint P2;

        public MeshTriang(IMeshPoint p0, IMeshPoint p1, IMeshPoint p2)
        {
            P0 = p0;
            P1 = p1;
            P2 = p2;
        }
    }
}
