using Grand;

namespace Snow
{
    /// <summary>
    /// 拾取顶点
    /// </summary>
    public interface IMeshPoint
    {

        /// <summary>
        /// The vertex of this object that picking uses.
        /// </summary>
        Point3d GetPoint();

    }
}
