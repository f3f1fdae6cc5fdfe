using Grand;

namespace Snow
{
    /// <summary>
    /// 拖拽
    /// </summary>
    public interface IDrag
    {
        /// <summary>
        /// v is a displacement to apply, not a target position.
        /// </summary>
        void Drag(Grand.Vector3d v);
    }
}
