/*
 * Turns on visual styles, then runs MForm as the main window until it closes.
 */
using System;
using System.Windows.Forms;

namespace BasePlate
{
    internal static class Program
    {
        [STAThread]
        private static void Main()
        {
            // Must run before any control is made for the styles to apply.
            Application.EnableVisualStyles();
            Application.Run(new MForm());
        }
    }
}
