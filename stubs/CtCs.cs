// Stand-in for the suite's traditional-to-simplified Chinese engine (LVCtCsTranslationEngineLib),
// handing on to opencc (t2s).
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;

namespace LVCtCsTranslationEngineLib
{
    /// <summary>
    /// Translate pipes the text as UTF-8 through opencc with the t2s configuration and returns its
    /// output; set_Preference stores nothing.
    /// </summary>
    public class TranslationPreferences
    {
        public void set_Preference(string name, string value)
        {
        }
    }

    [ProgId("K15CtCsTranslationEngine.TranslationEngine")]
    public class TranslationEngineClass
    {
        public TranslationPreferences Preferences { get; set; }

        public object GetDefaultPreferences() { return new TranslationPreferences(); }

        public string Translate(string text)
        {
            var start = new ProcessStartInfo("opencc", "-c t2s.json")
            {
                UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true,
                StandardOutputEncoding = Encoding.UTF8,
            };
            using (Process opencc = Process.Start(start))
            {
                var input = new System.IO.StreamWriter(opencc.StandardInput.BaseStream, new UTF8Encoding(false));
                input.Write(text);
                input.Close();
                string result = opencc.StandardOutput.ReadToEnd();
                opencc.WaitForExit();
                return result;
            }
        }
    }
}
