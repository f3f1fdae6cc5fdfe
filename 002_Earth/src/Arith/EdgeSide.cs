/*
 * Declares a two-value enumeration that tells a left side from a right side.
 */
namespace Earth.Arith
{
    enum EdgeSide
    {
        /// <summary>
        /// As the first member it is zero, so it is the default value.
        /// </summary>
        esLeft,
        esRight
    }
}
