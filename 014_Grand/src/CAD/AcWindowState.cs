/*
 * Names three window states as int codes: minimized 2, maximized 3, normal 4.
 */
using System.Windows.Forms;

using Grand;

namespace Grand.CAD
{
    public enum AcWindowState : int
    {
        acMin = 0x00000002,
        acMax = 0x00000003,
        acNorm = 0x00000004
    }
}
