/*
 * Starts the Windows Forms application: enables visual styles, then runs the main form's message
 * loop until that form closes.
 */
using System;
using System.Windows.Forms;
using NorthernApex.Logger;
using NorthernApex.RFID.EPCglobal.TDS;
using NorthernApex.RFID.ThingMagic;
using NorthernApex.Utility;

namespace RenroVo.Pridanor.BayTagInit
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            // Must come before any window is created, or it throws.
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new frmMain());
        }
    }
}
