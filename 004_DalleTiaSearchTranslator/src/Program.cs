using System;
using System.Windows.Forms;

namespace DalleTia.SearchTranslator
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
            MainForm form = new MainForm();
            if (args.Length == 4)
            {
                form.Load += delegate { form.SetCommandParam(int.Parse(args[0]), args[1], args[2], args[3]); };
            }
            Application.Run(form);
        }
    }
}
