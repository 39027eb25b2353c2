/*
 * Holds the translation engine settings shared by the Office add-ins and hands work to COM helper
 * objects. The state is a selected engine pair such as "English to Japanese", its source and
 * target languages and a style, plus parallel arrays of internal names and display names that back
 * index-based lists. LoadEngineStatus restores the selection from the registry, InitializeEngines
 * builds the lists and may move the selection to an available engine, and InitializeStyles fills
 * the styles for that pair, each step reading what the previous one set. Most other members catch
 * exceptions and return false or an empty result.
 */
namespace AddinCommonLibrary
{

    using LVXHELPERLib;

    using FILTERLANGUAGESLib;

    using TAROHELPERLib;

    using Microsoft.Win32;

    using System;

    using System.Linq;

    public class CommonLibrary 
    {
        /// <summary>
        /// ProgIDs handed to LaunchKoryaAppletEx so the helper knows which applet to open with the
        /// current pair and style.
        /// </summary>
        private const string fProgID_TranslationAssistantLight = "K15TranslatorAssistantLight.Application";
        private const string fProgID_DictionaryBrowserLight = "K15DictionaryBrowserLight.Application";
        private const string fProgID_SearchTranslator = "K15SearchTranslator.Application";
        private const string fProgID_TranslationStyleManager = "K15TranslationStyleManager.Application";
        private const string fProgID_Agent = "K15Agent.LVSpeech";
        private const string fProgID_TranslationAssistant = "K15TranslationAssistant.Application";
        /// <summary>
        /// Per-user key under which LoadEngineStatus and SaveEngineStatus keep one subkey per
        /// caller-supplied name.
        /// </summary>
        private const string fStatusRegistryKey = @"Software\DalleTia_Corp\KoryaV15\Addin2007";
        private const string fEngiePairName = "EnginePair";
        private const string fEngieSourceName = "EngineSource";
        private const string fEngieTargetName = "EngineTarget";
        private const string fEngieStyleName = "EngineStyle";
        /// <summary>
        /// Machine-wide key whose InstallFolder value gives the root folder for LaunchHtmlHelp.
        /// </summary>
        private const string fHelpInfoKey = @"SOFTWARE\DalleTia_Corp\KoryaV15";
        private const string fHelpInfoName = "InstallFolder";
        private const string c_execTranslatorAssistantLight = @"\K15TranslatorAssistantLightApp.exe";

        private LVXHELPERLib.XlateHelper fXlateHelper;
        private FILTERLANGUAGESLib.FilterLanguagePair fFilterLang;
        private LVXHELPERLib.VBAHelper fVBAHelper;
        private TAROHELPERLib.HelperCom fTaroHelper;

        /// <summary>
        /// Reset to false when SyncTranslate starts, and set back to true when a translation throws
        /// or IsCancel reports a cancel; IsTranslationOK reports it.
        /// </summary>
        private bool g_TranslationOK;

        /// <summary>
        /// Current selection as internal names, for example "English to Japanese", "English",
        /// "Japanese"; all translation and launch calls pass fEnginePair and fEngineStyle.
        /// </summary>
        private string fEnginePair;
        private string fSourceLanguage;
        private string fTargetLanguage;
        private string fEngineStyle;

        /// <summary>
        /// Internal names for the lists, filled by InitializeEngines and InitializeStyles; the
        /// Selected* properties search them with Array.IndexOf.
        /// </summary>
        private Array fEnginePairs;
        private Array fSourceLanguages;
        private Array fTargetLanguages;
        private Array fEngineStyles;

        /// <summary>
        /// Display names at the same indexes as the internal arrays above, so GetEnginePairName(i)
        /// shows the entry that SetEnginePairIndex(i) selects.
        /// </summary>
        private Array fEnginePairsUI;
        private Array fSourceLanguagesUI;
        private Array fTargetLanguagesUI;
        private Array fEngineStylesUI;

        /// <summary>
        /// Creates the four COM helpers once; every later call on this instance uses these same
        /// objects.
        /// </summary>
        public CommonLibrary() 
        {
            // COM objects instantiation

            this.fXlateHelper = new LVXHELPERLib.XlateHelper();
            
            this.fFilterLang = new FILTERLANGUAGESLib.FilterLanguagePair();

            this.fVBAHelper = new LVXHELPERLib.VBAHelper();

            this.fTaroHelper = new TAROHELPERLib.HelperCom();

            this.g_TranslationOK = true;
        }

        /// <summary>
        /// Splits the pair at its first and last space: "English to Japanese" has spaces at 7 and
        /// 10, giving "English" from 0..6 and "Japanese" from 11. A pair with no space makes
        /// IndexOf return -1, and Substring(0, -1) throws ArgumentOutOfRangeException.
        /// </summary>
        private void EnginePairToSourceTarget()
        {
            int index = fEnginePair.IndexOf(' ');
            fSourceLanguage = fEnginePair.Substring(0, index);
            index = fEnginePair.LastIndexOf(' ');
            fTargetLanguage = fEnginePair.Substring(index + 1);
        }

        /// <summary> Initialize with only EX-J for System Requirement </summary>
        public bool 
        InitializeEngines(bool isExJonly)
        {
            try 
            {
                // The fixed list has two pairs, so the Length == 2 branch below handles it. Source
                // and target lists both hold English and Japanese.
                if (isExJonly)
                {
                    this.fEnginePairs = Array.CreateInstance(typeof(string), 2);
                    this.fSourceLanguages = Array.CreateInstance(typeof(string), 2);
                    this.fTargetLanguages = Array.CreateInstance(typeof(string), 2);

                    fEnginePairs.SetValue("English to Japanese", 0);
                    fEnginePairs.SetValue("Japanese to English", 1);

                    fSourceLanguages.SetValue("English", 0);
                    fSourceLanguages.SetValue("Japanese", 1);

                    fTargetLanguages.SetValue("English", 0);
                    fTargetLanguages.SetValue("Japanese", 1);
                }
                else
                {
                    // Source and target lists come from the same call, so both hold the same
                    // languages and any source can be paired with any target.
                    this.fEnginePairs = 
                        (Array)fFilterLang.GetFilteringLanguagePairs();
                    this.fSourceLanguages    = 
                        (Array)fFilterLang.GetFilteringLanguages();
                    this.fTargetLanguages    = 
                        (Array)fFilterLang.GetFilteringLanguages();
                }

                // UILanguage処理
                if (fEnginePairs.Length > 2)
                {
                    int x = 0;
                    int y = 0;
                    int z = 0;
                    
                    fSourceLanguagesUI = Array.CreateInstance(typeof(string), fSourceLanguages.Length);
                    foreach (string strLang in fSourceLanguages)
                    {
                        fSourceLanguagesUI.SetValue(
                            fXlateHelper.GetUILanguageName(strLang,
                                    UILANGUAGETYPE.UILANGUAGE_LANGUAGE_ONLY, 
                                    UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), 
                            x);
                        x++;
                    }

                    fTargetLanguagesUI = Array.CreateInstance(typeof(string), fTargetLanguages.Length);
                    foreach (string strLang in fTargetLanguages)
                    {
                        fTargetLanguagesUI.SetValue(
                            fXlateHelper.GetUILanguageName(strLang,
                                    UILANGUAGETYPE.UILANGUAGE_LANGUAGE_ONLY, 
                                    UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE),
                            y);
                        y++;
                    }

                    fEnginePairsUI   = Array.CreateInstance(typeof(string), fEnginePairs.Length);
                    foreach (string strLang in fEnginePairs)
                    {
                        fEnginePairsUI.SetValue(
                            fXlateHelper.GetUILanguagePair(strLang, 
                                    UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE),
                            z);
                        z++;
                    }

                    // When the loaded pair has no engine, every source/target combination is tried
                    // in list order, and the first one IsEngineAvailable reports as nonzero is
                    // selected. If none is, fEnginePair keeps the last combination tried, while
                    // the source and target fields stay unchanged.
                    if (fXlateHelper.IsEngineAvailable(this.fEnginePair) == 0)
                    {
                        bool found = false;
                        foreach (string source in fSourceLanguages)
                        {
                            foreach (string target in fTargetLanguages)
                            {
                                fEnginePair = source + " to " + target;
                                if (fXlateHelper.IsEngineAvailable(this.fEnginePair) != 0)
                                {
                                    this.fSourceLanguage = source;
                                    this.fTargetLanguage = target;
                                    found = true;
                                    break;
                                }
                            }
                            // The inner break only leaves the target loop, so this flag stops the
                            // source loop as well.
                            if (found)
                            {
                                break;
                            }
                        }
                    }
                }
                else if (fEnginePairs.Length == 2)
                {
                    int x = 0;
                    int y = 0;
                    
                    this.fSourceLanguagesUI = Array.CreateInstance(typeof(string), fSourceLanguages.Length);
                    foreach (string strLang in fSourceLanguages)
                    {
                        fSourceLanguagesUI.SetValue(fXlateHelper.GetUILanguageName(strLang, 
                            UILANGUAGETYPE.UILANGUAGE_LANGUAGE_ONLY,
                            UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), x);
                        x++;
                    }

                    this.fTargetLanguagesUI = Array.CreateInstance(typeof(string), fTargetLanguages.Length);
                    foreach (string strLang in fTargetLanguages)
                    {
                        fTargetLanguagesUI.SetValue(fXlateHelper.GetUILanguageName(strLang, 
                            UILANGUAGETYPE.UILANGUAGE_LANGUAGE_ONLY, 
                            UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), y);
                        y++;
                    }

                    this.fEnginePairsUI   = Array.CreateInstance(typeof(string), 2);
                    fEnginePairsUI.SetValue(
                        fXlateHelper.GetUILanguagePair((string)fEnginePairs.GetValue(0), 
                            UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), 0);
                    fEnginePairsUI.SetValue(
                        fXlateHelper.GetUILanguagePair((string)fEnginePairs.GetValue(1), 
                            UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), 1);

                    // Falls back to the first listed pair that has an engine, and derives source
                    // and target from its text.
                    if (fXlateHelper.IsEngineAvailable(fEnginePair) == 0)
                    {
                        foreach (string strLang in fEnginePairs)
                        {
                            if (fXlateHelper.IsEngineAvailable(strLang) != 0)
                            {
                                fEnginePair = strLang;
                                EnginePairToSourceTarget();
                                break;
                            }
                        }
                    }
                }
                else if (fEnginePairs.Length == 1) 
                {
                    // Only the pair list gets display names here; the source and target display
                    // arrays are not rebuilt. The single pair becomes the selection whatever was
                    // loaded.
                    fEnginePairsUI = Array.CreateInstance(typeof(string), 1);
                    fEnginePairsUI.SetValue(
                        fXlateHelper.GetUILanguagePair(
                            (string)fEnginePairs.GetValue(0), 
                            UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), 0);
                    fEnginePair = (string)fEnginePairs.GetValue(0);
                    EnginePairToSourceTarget();
                }
                else 
                {
                    // With no pairs, the selection becomes empty strings and GetEnginePairName has
                    // nothing to return.
                    this.fEnginePairsUI  = Array.CreateInstance(typeof(string), 0);
                    this.fEnginePair     = "";
                    this.fSourceLanguage = "";
                    this.fTargetLanguage = "";
                }
            }
            catch 
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Reads fEnginePair, so it belongs after InitializeEngines, which may have changed it. An
        /// unavailable pair gets empty style lists and EngineStyleCount returns 0.
        /// </summary>
        public bool 
        InitializeStyles() 
        {
            try 
            {
                if (fXlateHelper.IsEngineAvailable(this.fEnginePair) == 0) 
                {
                    this.fEngineStyles = Array.CreateInstance(typeof(string), 0);
                    this.fEngineStylesUI = Array.CreateInstance(typeof(string), 0);
                }
                else 
                {
                    this.fEngineStyles = (Array)fXlateHelper.GetPrefsNames(fEnginePair);
                    this.fEngineStylesUI = (Array)fXlateHelper.GetUIPrefsNames2(fEnginePair, fEngineStyles);

                    // Only an empty-string style is replaced by the first style. A null style
                    // stays null. If the pair returns no styles, GetValue(0) throws and the method
                    // returns false.
                    if (fEngineStyle == "") 
                    {
                        fEngineStyle = (string)fEngineStyles.GetValue(0);
                    }
                }
            }
            catch 
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Defaults are set before any registry access, so a failure leaves English to Japanese
        /// with no style, or the values read before the error. CreateSubKey makes the key when
        /// missing. GetValue returns the given default when a value is absent, and a value of
        /// another type fails the string cast.
        /// </summary>
        public void 
        LoadEngineStatus(string subkey) 
        {
            this.fEnginePair     = "English to Japanese";
            this.fSourceLanguage = "English";
            this.fTargetLanguage = "Japanese";
            this.fEngineStyle    = "";

            try 
            {
                string path = fStatusRegistryKey + @"\" + subkey;
                RegistryKey regkey = Registry.CurrentUser.CreateSubKey(
                    path, RegistryKeyPermissionCheck.ReadWriteSubTree);

                this.fEnginePair     = (string)regkey.GetValue(fEngiePairName,  this.fEnginePair);
                this.fSourceLanguage = (string)regkey.GetValue(fEngieSourceName, this.fSourceLanguage);
                this.fTargetLanguage = (string)regkey.GetValue(fEngieTargetName, this.fTargetLanguage);
                this.fEngineStyle    = (string)regkey.GetValue(fEngieStyleName,  this.fEngineStyle);

                regkey.Close();
            }
            catch 
            {
            }
        }

        public void 
        SaveEngineStatus(string subkey) 
        {
            try 
            {
                // Values are written in order. If one SetValue throws, for example on a null
                // style, the values before it stay written and the error is swallowed.
                string path = fStatusRegistryKey + @"\" + subkey;
                RegistryKey regkey = Registry.CurrentUser.CreateSubKey(
                    path, RegistryKeyPermissionCheck.ReadWriteSubTree);

                regkey.SetValue(fEngiePairName,  this.fEnginePair);
                regkey.SetValue(fEngieSourceName, this.fSourceLanguage);
                regkey.SetValue(fEngieTargetName, this.fTargetLanguage);
                regkey.SetValue(fEngieStyleName,  this.fEngineStyle);

                regkey.Close();
            }
            catch 
            {
            }
        }

        public string TranslationAssistantProgID 
        {
            get 
            {
                return fProgID_TranslationAssistant;
            }
        }

        public bool EngineAvailable 
        {
            get 
            {
                // IsEngineAvailable returns an int; any nonzero value counts as available.
                if (fXlateHelper.IsEngineAvailable(this.fEnginePair) == 0) 
                {
                    return false;
                }
                else 
                {
                    return true;
                }
            }
        }

        public bool AgentSpeechEnabled 
        {
            get 
            {
                // Only checks that a class carrying the speech ProgID is loaded. Nothing is created
                // and nothing is started.
                if (!AppDomain.CurrentDomain.GetAssemblies().Where(a => !a.IsDynamic).SelectMany(a => a.GetExportedTypes()).Any(t => ((System.Runtime.InteropServices.ProgIdAttribute[])t.GetCustomAttributes(typeof(System.Runtime.InteropServices.ProgIdAttribute), false)).Any(p => p.Value == fProgID_Agent))) 
                {
                    return false;
                }
                else 
                {
                    return true;
                }
            }
        }

        public bool IsDoubleBytesLanguage(string strLang) 
        {
            // Exact, case-sensitive comparison with the internal language names, so "japanese"
            // returns false.
            if (strLang == "Japanese" || 
                strLang == "Chinese"  || strLang == "ChineseS" || strLang == "ChineseT" || 
                strLang == "Korean") 
            {
                return true;
            }
            else 
            {
                return false;
            }
        }

        public bool IsTranslationOK() 
        {
            return g_TranslationOK;
        }

        public bool GetSharedFontName(out string SrcFont, out string DstFont) 
        {
            // Preset so the out parameters hold empty strings when the helper call throws.
            SrcFont = "";
            DstFont = "";

            try 
            {
                fXlateHelper.GetDefaultFontName(fEnginePair, out SrcFont, out DstFont);
            }
            catch 
            {
                return false;
            }

            return true;
        }

        /// <summary> Access to Engine Pair prop </summary>
        public int EnginePairCount 
        {
            get 
            {
                // Throws NullReferenceException if InitializeEngines has never assigned
                // fEnginePairs.
                return fEnginePairs.Length;
            }
        }

        public int SelectedEnginePair 
        {
            get 
            {
                // A selection missing from the list maps to 0, so a stored "French to German" not
                // offered by the engines shows the first entry. The other Selected* properties
                // follow the same rule.
                int index = Array.IndexOf(fEnginePairs, fEnginePair);
                if (index == -1) 
                {
                    return 0;
                }
                else 
                {
                    return index;
                }
            }
        }

        public string CurrentEnginePair 
        {
            get 
            {
                return fEnginePair;
            }
            set 
            {
                // Setting the pair here does not update source, target or style;
                // SetEnginePairIndex does.
                fEnginePair = value;
            }
        }

        public int EngineSourceCount 
        {
            get 
            {
                return fSourceLanguages.Length;
            }
        }

        public int SelectedEngineSource 
        {
            get 
            {
                int index = Array.IndexOf(fSourceLanguages, fSourceLanguage);
                if (index == -1) 
                {
                    return 0;
                }
                else 
                {
                    return index;
                }
            }
        }

        public string CurrentEngineSource 
        {
            get 
            {
                return fSourceLanguage;
            }
            set 
            {
                fSourceLanguage = value;
            }
        }

        public int EngineTargetCount 
        {
            get 
            {
                return fTargetLanguages.Length;
            }
        }

        public int SelectedEngineTarget 
        {
            get 
            {
                int index = Array.IndexOf(fTargetLanguages, fTargetLanguage);
                if (index == -1) 
                {
                    return 0;
                }
                else 
                {
                    return index;
                }
            }
        }

        public string CurrentEngineTarget 
        {
            get 
            {
                return fTargetLanguage;
            }
            set 
            {
                fTargetLanguage = value;
            }
        }

        /// <summary>
        /// Returns the display name; an index outside the list throws IndexOutOfRangeException.
        /// </summary>
        public string GetEnginePairName(int index) 
        {
            return (string)fEnginePairsUI.GetValue(index);
        }

        /// <summary>
        /// Clears the style so that InitializeStyles selects the first style of the new pair.
        /// </summary>
        public void SetEnginePairIndex(int selectedIndex) 
        {
            fEnginePair = (string)fEnginePairs.GetValue(selectedIndex);
            fEngineStyle = "";
            EnginePairToSourceTarget();
        }

        /// <summary>
        /// Same as SetEnginePairIndex but keeps the current style.
        /// </summary>
        public void SetEnginePairIndexOutlook(int selectedIndex) 
        {
            fEnginePair = (string)fEnginePairs.GetValue(selectedIndex);
            EnginePairToSourceTarget();
        }

        public string GetEngineSourceName(int index) 
        {
            return (string)fSourceLanguagesUI.GetValue(index);
        }

        /// <summary>
        /// Rebuilds the pair from its halves: choosing "Japanese" with target "English" gives
        /// "Japanese to English". The result need not be a listed pair; SelectedEnginePair then
        /// returns 0 and EngineAvailable tells whether it has an engine.
        /// </summary>
        public void SetEngineSourceIndex(int selectedIndex) 
        {
            fSourceLanguage = (string)fSourceLanguages.GetValue(selectedIndex);
            fEnginePair = fSourceLanguage + " to " + fTargetLanguage;
            fEngineStyle = "";
        }

        public string GetEngineTargetName(int index) 
        {
            return (string)fTargetLanguagesUI.GetValue(index);
        }

        /// <summary>
        /// Mirror of SetEngineSourceIndex with the target changed.
        /// </summary>
        public void SetEngineTargetIndex(int selectedIndex) 
        {
            fTargetLanguage = (string)fTargetLanguages.GetValue(selectedIndex);
            fEnginePair = fSourceLanguage + " to " + fTargetLanguage;
            fEngineStyle = "";
        }

        public int EngineStyleCount 
        {
            get 
            {
                return fEngineStyles.Length;
            }
        }

        public int SelectedEngineStyle 
        {
            get 
            {
                int index = Array.IndexOf(fEngineStyles, fEngineStyle);
                if (index == -1) 
                {
                    return 0;
                }
                else 
                {
                    return index;
                }
            }
        }

        public string CurrentEngineStyle 
        {
            get {
                return fEngineStyle;
            }
            set {
                fEngineStyle = value;
            }
        }

        public string GetEngineStyleName(int index) 
        {
            return (string)fEngineStylesUI.GetValue(index);
        }

        public void SetEngineStyleIndex(int selectedIndex) 
        {
            // No other field changes; the style is passed with the pair on the next translation or
            // launch.
            fEngineStyle = (string)fEngineStyles.GetValue(selectedIndex);
        }

        //
        // Translation functions
        //
        public string SyncTranslate(string strSrc) 
        {
            try 
            {
                // The engine gets the pair and style before each translation, so changes to the
                // selection apply to the next call. On an exception the result is "" and the flag
                // returns to true.
                g_TranslationOK = false;
                fXlateHelper.SetEnginePairAndPrefs(fEnginePair, fEngineStyle);
                return fXlateHelper.SyncTranslate(strSrc);
            }
            catch 
            {
                g_TranslationOK = true;
                return "";
            }
        }

        /// <summary> Used by only Outlook </summary>
        public bool ShowCancelDialog() 
        {
            try 
            {
                // If the current pair is not in the list, IndexOf gives -1, GetValue(-1) throws
                // and the method returns false without a dialog.
                int index = Array.IndexOf(fEnginePairs, fEnginePair);
                string s  = (string)fEnginePairsUI.GetValue(index);

                fVBAHelper.ShowCancelDialog(s);
            }
            catch 
            {
                return false;
            }

            return true;
        }

        /// <summary> Used by only Outlook. </summary>
        public bool HideCancelDialog() 
        {
            try 
            {
                fVBAHelper.HideCancelDialog();
            }
            catch 
            {
                return false;
            }
            return true;
        }

        /// <summary> Used by only Outlook. </summary>
        public bool IsCancel() 
        {
            bool cancel;

            try 
            {
                // cancel is true when bCancel equals 0 or reading it throws; a true result also
                // sets the flag to true.
                cancel = fVBAHelper.bCancel == 0;
            }
            catch 
            {
                cancel = true;
            }

            if (cancel) 
            {
                g_TranslationOK = true;
            }

            return cancel;
        }

        //
        // shell functions
        //

        public bool LaunchTranslationAssistant(string s) 
        {
            try 
            {
                // The second argument is 0 here; LaunchTranslationViewer2 passes its both argument
                // in that place.
                fXlateHelper.LaunchKoryaAppletEx(
                    fProgID_TranslationAssistant, 0, s, fEnginePair, fEngineStyle);
            }
            catch 
            {
                return false;
            }
            return true;
        }

        public bool LaunchTranslationViewer(string s) 
        {
            try 
            {
                fXlateHelper.LaunchKoryaAppletEx(
                    fProgID_TranslationAssistantLight, 0, s, fEnginePair, fEngineStyle);
            }
            catch 
            {
                return false;
            }
            return true;
        }

        public bool LaunchTranslationViewer2(string s, int both) 
        {
            try 
            {
                fXlateHelper.LaunchKoryaAppletEx(
                    fProgID_TranslationAssistantLight, both, s, fEnginePair, fEngineStyle);
            }
            catch 
            {
                return false;
            }
            return true;
        }

        public bool LaunchDictionaryViewer(string s) 
        {
            try 
            {
                fXlateHelper.LaunchKoryaAppletEx(fProgID_DictionaryBrowserLight, 0, s, fEnginePair, fEngineStyle);
            }
            catch 
            {
                return false;
            }
            return true;
        }

        public bool LaunchSearchTranslation(string s) 
        {
            try 
            {
                fXlateHelper.LaunchKoryaAppletEx(fProgID_SearchTranslator, 0, s, fEnginePair, fEngineStyle);
            }
            catch 
            {
                return false;
            }
            return true;
        }

        public bool LaunchAddinSpeech(string s) 
        {
            try 
            {
                // A null or empty string returns true without calling the speech helper.
                if (s != null && s.Length > 0) 
                {
                    fTaroHelper.LVSpeechWithSelectLanguage(s);
                }
            }
            catch 
            {
                return false;
            }
            return true;
        }

        public bool LaunchStyleManager(string s) 
        {
            try 
            {
                // Opens the style manager for the current pair and style.
                fXlateHelper.ShowTranslationStyleManager(0, 0, fEnginePair, fEngineStyle);
            }
            catch 
            {
                return false;
            }
            return true;
        }

        public bool LaunchHtmlHelp(string file, string contents)
        {
            try 
            {
                // If the key or value is missing, a null is dereferenced or concatenated, and a
                // missing key ends in false. The file argument is appended directly, so it needs a
                // leading backslash: "\x.chm" gives the folder plus "\AddinFiles\x.chm". contents
                // is the topic to open.
                RegistryKey regKey = Registry.LocalMachine.OpenSubKey(fHelpInfoKey);
                string destinationFolder = (string)regKey.GetValue(fHelpInfoName);
                regKey.Close();
                string helpPath = destinationFolder + @"\AddinFiles" + file;
                System.Windows.Forms.Help.ShowHelp(null, helpPath, 
                    System.Windows.Forms.HelpNavigator.Topic, contents);
            }
            catch 
            {
                return false;
            }

            return true;
        }
    }
}
