/*
 * Starts the program: turns on visual styles, then runs the main window until it closes.
 */
using System;
using System.Windows.Forms;

namespace EvvaNor
{
    internal static class Program
    {
        [STAThread]
        private static void Main()
        {
            Application.EnableVisualStyles();
            Application.Run(new MainForm());
        }
    }
}
