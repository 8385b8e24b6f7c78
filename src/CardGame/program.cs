/*
 * Enables visual styles and the text-rendering default before any window exists, then runs Form1's
 * message loop until the application exits.
 */
using System;
using System.Windows.Forms;

namespace CardGame
{
    static class program
    {
        /// <summary>
        /// アプリケーションのメイン エントリ ポイントです。
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new Form1());
        }
    }
}
