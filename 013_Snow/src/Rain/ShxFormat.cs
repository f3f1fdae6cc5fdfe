using System.Windows.Forms;
using Grand;

namespace Rain
{
    /// <summary>
    /// Shape font layouts a loader can tell apart. Values run from 0 to 3 in declared order.
    /// </summary>
    enum ShxFormat
    {
        /// <summary>
        /// 标准字体格式
        /// 261核心：1Ah 
        /// 10+007+36
        /// </summary>
        shx1_0,


        shx1_1,
        /// <summary>
        /// 大字体格式
        /// 1A00000Dh 
        /// 14+004+39
        /// </summary>
        shxBigFont1_0,

        /// <summary>
        /// 最新Unicode格式
        /// "AutoCAD-86 Shapes 1.0"
        /// </summary> 
        shxUnicode1_0,

    }
}
