/*
 * Combinable mode flags: each named value is a distinct power of two, and None is zero.
 */
namespace Snow
{
    public enum GMode
    {
        None=0,
        /// <summary>
        /// 挂起
        /// </summary>
        NotPrinting=1,
        NotDWG=2,
        SeleFill=4,
        NotVisual = 8
    }
}
