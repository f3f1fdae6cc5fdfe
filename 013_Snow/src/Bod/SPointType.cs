/*
 * Point classification codes, with UNKNOWN as the zero default value.
 */
using Grand;

namespace Snow.Bod
{
    enum SPointType
    {
        UNKNOWN = 0,
        POINT = 1,
        FACE = 2,
        EDGE = 3
    };
}
