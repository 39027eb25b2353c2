// Stand-in for the translation suite's COM components (LVXHELPERLib, FILTERLANGUAGESLib,
// TAROHELPERLib) and its applet contract (DalleTia.Interfaces). The suite cannot be had here:
// this plays its part with the members that the project calls. The installed pairs come from
// suite-pairs.txt (or the file that the environment variable SUITE_PAIRS names), the words
// from glossary.txt; style names from the registry, with defaults where absent. The search
// translator and the speech agent start this project's own applets (004 and 001).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Win32;

namespace DalleTia.Interfaces
{
    /// <summary>The suite's contract with its applets.</summary>
    public interface IKoryaAppletInterface
    {
        /// <summary>
        /// Plays the suite from text files beside the program: the installed pairs are read again
        /// on each access, and the glossary is read once. An engine counts as available for a
        /// listed pair or for two listed pairs that meet in English, and translation swaps glossary
        /// words longest first, chaining through English when the pair is not listed.
        /// SetEnginePairAndPrefs holds the pair used by SyncTranslate and LookupWords. Style names
        /// come from the current user's registry, with fallbacks. Launching the search translator
        /// or the speech agent starts this project's programs under mono, and other requests are
        /// only printed to standard error.
        /// </summary>
        void SetCommandParam(int lCommand, string strCommand, string pair, string style);
    }
}

namespace LVXHELPERLib
{
    public enum UILANGUAGETYPE { UILANGUAGE_LANGUAGE_ONLY = 0 }
    public enum UILANGUAGESHORTCUT { UILANGUAGE_SHORTCUT_FALSE = 0 }
    public enum ALLOWCROSSENGINE { SHOW_ONLY_TRUE_EIJI = 0 }

    /// <summary>What the suite has installed: its pairs and its glossary.</summary>
    public static class SuiteData
    {
        static string Folder { get { return AppDomain.CurrentDomain.BaseDirectory; } }

        public static string[] Pairs
        {
            get
            {
                string file = Environment.GetEnvironmentVariable("SUITE_PAIRS");
                return File.ReadAllLines(Path.Combine(Folder, string.IsNullOrEmpty(file) ? "suite-pairs.txt" : file))
                    .Select(l => l.Trim()).Where(l => l.Length > 0).ToArray();
            }
        }

        public static string[] Languages
        {
            get { return Pairs.SelectMany(p => new[] { Source(p), Target(p) }).Distinct().ToArray(); }
        }

        public static string Source(string pair) { return pair.Split(new[] { " to " }, StringSplitOptions.None)[0]; }

        public static string Target(string pair)
        {
            string[] parts = pair.Split(new[] { " to " }, StringSplitOptions.None);
            return parts.Length > 1 ? parts[1] : "";
        }

        /// <summary>The glossary's entries, "pair TAB word TAB translations", read once.</summary>
        static readonly Lazy<string[][]> glossary = new Lazy<string[][]>(() =>
            File.ReadAllLines(Path.Combine(Folder, "glossary.txt"), System.Text.Encoding.UTF8)
                .Select(l => l.Split('\t')).Where(f => f.Length == 3).ToArray());

        /// <summary>The glossary's translations of a word for a direct pair, none when it has none.</summary>
        public static string[] Lookup(string pair, string word)
        {
            string[] entry = glossary.Value.FirstOrDefault(f => f[0] == pair && string.Equals(f[1], word, StringComparison.OrdinalIgnoreCase));
            return entry == null ? new string[0] : entry[2].Split('|');
        }

        public static IEnumerable<string> Words(string pair)
        {
            return glossary.Value.Where(f => f[0] == pair).Select(f => f[1]);
        }

        /// <summary>Reports a request to a program of the suite.</summary>
        public static void Report(string what)
        {
            Console.Error.WriteLine("suite: " + what);
        }

        /// <summary>
        /// Starts a program of this project, built in its folder (e.g.
        /// 004_DalleTiaSearchTranslator/src/bin/Debug/net48) above the running program, with the
        /// command line that its Program.Main takes, and reports it.
        /// </summary>
        public static void Start(string part, string exe, params string[] args)
        {
            DirectoryInfo root = new DirectoryInfo(Folder);
            while (root != null && !Directory.Exists(Path.Combine(root.FullName, part))) root = root.Parent;
            if (root == null) throw new FileNotFoundException(part + " is not found above " + Folder);
            string program = Path.Combine(root.FullName, part, "src", "bin", "Debug", "net48", exe);
            string arguments = string.Join(" ", new[] { program }.Concat(args).Select(a => "\"" + a.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\""));
            Process started = Process.Start(new ProcessStartInfo("mono", arguments) { UseShellExecute = false });
            Report("started " + started.Id + ": " + arguments);
        }
    }

    [ComImport, Guid("6B1F0C31-3C5E-4A52-9A0E-1C2E3D4F5A61"), CoClass(typeof(XlateHelperClass))]
    public interface XlateHelper
    {
        int IsEngineAvailable(string pair);
        object GetAllLanguagePairs(ALLOWCROSSENGINE allow);
        string GetUILanguageName(string language, UILANGUAGETYPE type, UILANGUAGESHORTCUT shortcut);
        string GetUILanguagePair(string pair, UILANGUAGESHORTCUT shortcut);
        object GetPrefsNames(string pair);
        object GetUIPrefsNames2(string pair, object names);
        void SetEnginePairAndPrefs(string pair, string style);
        string SyncTranslate(string text);
        int LookupWords(string word, string field, string match, string pos, ref object textFound, ref object textFound2, ref object textFunc);
        void GetDefaultFontName(string pair, out string srcFont, out string dstFont);
        void GetAppFontInfo(string pair, ref string dictionaryFontName, ref string styleFontName, ref int dictionaryFontSize, ref int styleFontSize);
        void LaunchKoryaAppletEx(string progId, int command, string text, string pair, string style);
        void ShowTranslationStyleManager(int hwnd, int flags, string pair, string style);
    }

    public class XlateHelperClass : XlateHelper
    {
        const string kPrefsKey = @"Software\DalleTia_Corp\KoryaV15\CommonPreferences\Translation Engine\";
        static readonly Dictionary<string, string> uiNames = new Dictionary<string, string>
        {
            { "English", "英語" }, { "Japanese", "日本語" }, { "ChineseS", "中国語(簡体字)" },
            { "ChineseT", "中国語(繁体字)" }, { "Korean", "韓国語" }, { "French", "フランス語" },
            { "German", "ドイツ語" }, { "Italian", "イタリア語" }, { "Spanish", "スペイン語" },
            { "Portuguese", "ポルトガル語" }, { "Russian", "ロシア語" },
        };

        string fPair = "";
        string fStyle = "";

        public int IsEngineAvailable(string pair)
        {
            string[] pairs = SuiteData.Pairs;
            string src = SuiteData.Source(pair ?? ""), dst = SuiteData.Target(pair ?? "");
            bool viaEnglish = src != dst && pairs.Contains(src + " to English") && pairs.Contains("English to " + dst);
            return pairs.Contains(pair) || viaEnglish ? 1 : 0;
        }

        public object GetAllLanguagePairs(ALLOWCROSSENGINE allow) { return SuiteData.Pairs; }

        public string GetUILanguageName(string language, UILANGUAGETYPE type, UILANGUAGESHORTCUT shortcut)
        {
            string name;
            return uiNames.TryGetValue(language, out name) ? name : language;
        }

        public string GetUILanguagePair(string pair, UILANGUAGESHORTCUT shortcut)
        {
            return GetUILanguageName(SuiteData.Source(pair), 0, 0) + "→" + GetUILanguageName(SuiteData.Target(pair), 0, 0);
        }

        /// <summary>The registry key of a pair's style names; E and J stand for English and Japanese.</summary>
        static string StyleKey(string pair)
        {
            Func<string, string> abbrev = l => l == "English" ? "E" : l == "Japanese" ? "J" : l;
            return kPrefsKey + "Korya2014 " + abbrev(SuiteData.Source(pair)) + " to " + abbrev(SuiteData.Target(pair)) + " Translation Engine 15.5\\Name";
        }

        public object GetPrefsNames(string pair)
        {
            if (IsEngineAvailable(pair) == 0) return new string[0];
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(StyleKey(pair)))
            {
                string[] names = key == null ? new string[0] : key.GetValueNames();
                return names.Length > 0 ? names : new[] { "Standard", "Business" };
            }
        }

        public object GetUIPrefsNames2(string pair, object names)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(StyleKey(pair)))
            {
                return ((string[])names).Select(n => key != null && key.GetValue(n) != null ? key.GetValue(n).ToString()
                    : n == "Standard" ? "一般" : n == "Business" ? "ビジネス" : n).ToArray();
            }
        }

        public void SetEnginePairAndPrefs(string pair, string style)
        {
            fPair = pair;
            fStyle = style;
        }

        /// <summary>Word by word from the glossary, the longest known word first; unknown words stay.
        /// A pair without a direct engine goes through English.</summary>
        public string SyncTranslate(string text)
        {
            if (IsEngineAvailable(fPair) == 0) throw new InvalidOperationException("no engine for " + fPair);
            return Translate(text, fPair);
        }

        static string Translate(string text, string pair)
        {
            if (!SuiteData.Pairs.Contains(pair))
            {
                string viaEnglish = Translate(text, SuiteData.Source(pair) + " to English");
                return Translate(viaEnglish, "English to " + SuiteData.Target(pair));
            }
            string[] words = SuiteData.Words(pair).OrderByDescending(w => w.Length).ToArray();
            var result = new System.Text.StringBuilder();
            int i = 0;
            while (i < text.Length)
            {
                string found = words.FirstOrDefault(w => string.Compare(text, i, w, 0, w.Length, StringComparison.OrdinalIgnoreCase) == 0
                    && !(char.IsLetter(w[0]) && w[0] < 0x3000 && ((i > 0 && char.IsLetter(text[i - 1])) || (i + w.Length < text.Length && char.IsLetter(text[i + w.Length])))));
                if (found == null)
                {
                    result.Append(text[i++]);
                }
                else
                {
                    result.Append(SuiteData.Lookup(pair, found)[0]);
                    i += found.Length;
                }
            }
            return result.ToString();
        }

        public int LookupWords(string word, string field, string match, string pos, ref object textFound, ref object textFound2, ref object textFunc)
        {
            string[] found = SuiteData.Lookup(fPair, word);
            textFound = word;
            textFound2 = found;
            return found.Length;
        }

        static string FontOf(string language)
        {
            return language == "Japanese" ? "MS UI Gothic" : language.StartsWith("Chinese") ? "SimSun" : language == "Korean" ? "Gulim" : "Arial";
        }

        public void GetDefaultFontName(string pair, out string srcFont, out string dstFont)
        {
            srcFont = FontOf(SuiteData.Source(pair));
            dstFont = FontOf(SuiteData.Target(pair));
        }

        public void GetAppFontInfo(string pair, ref string dictionaryFontName, ref string styleFontName, ref int dictionaryFontSize, ref int styleFontSize)
        {
            GetDefaultFontName(pair, out dictionaryFontName, out styleFontName);
            dictionaryFontSize = 9;
            styleFontSize = 9;
        }

        /// <summary>Starts this project's search translator; the suite's other programs are reported only.</summary>
        public void LaunchKoryaAppletEx(string progId, int command, string text, string pair, string style)
        {
            if (progId == "K15SearchTranslator.Application")
            {
                SuiteData.Start("004_DalleTiaSearchTranslator", "SearchTranslator.exe", command.ToString(), text, pair, style);
                return;
            }
            SuiteData.Report("launch " + progId + " command=" + command + " text=" + text + " pair=" + pair + " style=" + style);
        }

        public void ShowTranslationStyleManager(int hwnd, int flags, string pair, string style)
        {
            SuiteData.Report("style manager pair=" + pair + " style=" + style);
        }
    }

    [ComImport, Guid("6B1F0C31-3C5E-4A52-9A0E-1C2E3D4F5A62"), CoClass(typeof(VBAHelperClass))]
    public interface VBAHelper
    {
        void ShowCancelDialog(string text);
        void HideCancelDialog();
        int bCancel { get; }
        bool GetIsVistaEaro();
    }

    /// <summary>The cancel dialog: a small window with the text and a cancel button.</summary>
    public class VBAHelperClass : VBAHelper
    {
        Form fDialog;
        bool fCancelled;

        public void ShowCancelDialog(string text)
        {
            fCancelled = false;
            fDialog = new Form { Text = text, Width = 260, Height = 110, FormBorderStyle = FormBorderStyle.FixedDialog, TopMost = true };
            var cancel = new Button { Text = "キャンセル", Left = 90, Top = 30 };
            cancel.Click += (s, e) => fCancelled = true;
            fDialog.Controls.Add(cancel);
            fDialog.Show();
        }

        public void HideCancelDialog()
        {
            if (fDialog != null) fDialog.Close();
            fDialog = null;
        }

        public int bCancel { get { return fCancelled ? 0 : 1; } }

        public bool GetIsVistaEaro() { return false; }
    }
}

namespace FILTERLANGUAGESLib
{
    [ComImport, Guid("6B1F0C31-3C5E-4A52-9A0E-1C2E3D4F5A63"), CoClass(typeof(FilterLanguagePairClass))]
    public interface FilterLanguagePair
    {
        object GetFilteringLanguagePairs();
        object GetFilteringLanguages();
    }

    public class FilterLanguagePairClass : FilterLanguagePair
    {
        public object GetFilteringLanguagePairs() { return LVXHELPERLib.SuiteData.Pairs; }
        public object GetFilteringLanguages() { return LVXHELPERLib.SuiteData.Languages; }
    }
}

namespace TAROHELPERLib
{
    using System.Linq;

    [ComImport, Guid("6B1F0C31-3C5E-4A52-9A0E-1C2E3D4F5A64"), CoClass(typeof(HelperComClass))]
    public interface HelperCom
    {
        void LVSpeechWithSelectLanguage(string text);
    }

    public class HelperComClass : HelperCom
    {
        /// <summary>The speech agent reads the text with this project's speech applet: in Japanese
        /// where it has kana, in Chinese where it has Chinese characters only, else in English.</summary>
        public void LVSpeechWithSelectLanguage(string text)
        {
            LVXHELPERLib.SuiteData.Report("speech text=" + text);
            string language = text.Any(c => c >= '\u3040' && c <= '\u30FF') ? "Japanese"
                : text.Any(c => c >= '\u4E00' && c <= '\u9FFF') ? "Chinese" : "English";
            LVXHELPERLib.SuiteData.Start("001_DalleTiaChineseSpeaker", "ChineseSpeaker.exe", "1", text, language, "");
        }
    }

    /// <summary>The suite's speech agent, found by its ProgId.</summary>
    [ProgId("K15Agent.LVSpeech")]
    public class LVSpeechAgent
    {
    }
}
