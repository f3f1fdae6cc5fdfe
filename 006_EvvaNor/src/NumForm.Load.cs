using System;
using System.Windows.Forms;

namespace EvvaNor
{
    public partial class NumForm : Form
    {
        /// <summary>Shows the statistics the caller put in Records.</summary>
        private void NumForm_Load(object sender, EventArgs e)
        {
            dataTongYongBiao.DataSource = Records;
        }
    }
}
