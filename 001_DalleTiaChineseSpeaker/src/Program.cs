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
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            // The suite's command, "<command> <text> <pair> <style>", is handed on once the form has loaded.
            ChineseSpeakerForm form = new ChineseSpeakerForm();
            if (args.Length == 4)
            {
                form.Load += delegate { ((IKoryaAppletInterface)form).SetCommandParam(int.Parse(args[0]), args[1], args[2], args[3]); };
            }
            // Closing this form, which happens by itself after reading ends, ends the process.
            Application.Run(form);
        }
    }
}
