/*
 * Part of EForm: a static constructor sets defaults for the thread field and the config location,
 * and df loads stored values and sets stat from them.
 */
using System.Windows.Forms;
using Snow;
using Grand;
using System.Runtime.CompilerServices;
using System.IO.Compression;

namespace BasePlate
{
    public partial class EForm : Form
    {
        /// <summary>
        /// Needs arr to hold at least three items. When both checks hit, the second runs last, so
        /// stat ends as 3.
        /// </summary>
        void df()
        {
            arr = ReadAll();
            sh = Xh();
            if (arr[1] == "bb")
            {
                stat = 0;

            }
            if (arr[2] != "gg")
            {
                stat = 3;
            }
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        static EForm()
        {
            myThread = null;
            localPath = "c:\\";//本地路径默认C盘
            fileName = "config.txt";
        }
    }
}
