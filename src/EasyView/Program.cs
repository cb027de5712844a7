/*
 * Runs forms one after another: each Application.Run blocks until its form closes, then any form
 * placed in frmNext starts next.
 */
using System;
using System.Windows.Forms;
using NetWorkManagement;

namespace EasyView
{
    /// <summary>
    /// 入口类
    /// </summary>
    static class Program
    {
        private static Form frmNew = null;
        public static Form frmNext;
        /// <summary>
        /// 入口
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            frmNew = new frmMain();


            while (frmNew != null)
            {
                Application.Run(frmNew);
                System.GC.Collect(System.GC.GetGeneration(frmNew));
                // frmNext is cleared after it is taken, so a form that sets nothing ends the loop
                // and the program.
                frmNew = frmNext;
                frmNext = null;
            }

        }
    }
}
