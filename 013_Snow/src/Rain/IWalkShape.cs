using Grand;

namespace Rain
{
    /// <summary>
    /// Takes a shape as a pen path; implementations keep the current pen position between calls.
    /// </summary>
    interface IWalkShape
    {
        /// <summary>
        /// 移动画笔位置
        /// </summary>
        /// <param name="pt"></param>
        void MoveTo(Point2d pt);

        /// <summary>
        /// 从当前位置带画笔画到指定位置
        /// </summary>
        /// <param name="pt"></param>
        void LineTo(Point2d pt);

    }
}
