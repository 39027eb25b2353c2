using System;
using System.Windows.Forms;
using DalleTia.Interfaces;

namespace DalleTia.ChineseSpeaker
{
    static class Program
    {
        /// <summary>
        /// アプリケーションのメイン エントリ ポイントです。
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            // Closing this form, which happens by itself after reading ends, ends the process.
            Application.Run(new ChineseSpeakerForm());
        }
    }
}
