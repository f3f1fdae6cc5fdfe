using System;
using System.Windows.Forms;

namespace EvvaNor
{
    public partial class SetupForm : Form
    {
        /// <summary>As the time option does, the export option takes effect at once.</summary>
        private void chk_Export_CheckedChanged(object sender, EventArgs e)
        {
            if (isLoaded) DataTables.MB_Setup.Hxdy = chk_Export.Checked;
        }
    }
}
