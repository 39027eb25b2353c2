/*
 * Reads text received by a command aloud with the SAPI voice, one line at a time, in a small
 * window. SetCommandParam records the command, language and text, and queues DoCommand on the
 * form's thread. DoCommand splits the text into lines, then shows and speaks the first. The
 * tmSpeech timer polls the voice every 300 ms, starts the next line when one is done, and closes
 * the form after the last. Text in any language other than English or Japanese passes through the
 * conversion engine when it was found at load. Window bounds and volume persist under the current
 * user's registry key, and the rate is derived from a separate speed key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DalleTia.Interfaces;
using SpeechLib;
using Microsoft.Win32;

namespace DalleTia.ChineseSpeaker
{
    public partial class ChineseSpeakerForm : Form,IKoryaAppletInterface
    {
        #region Constants
        /// <summary>
        /// Position and preference entries live in sub keys formed by appending c_regPosSubKey or
        /// c_regPrefSubKey to this key.
        /// </summary>
        private const string c_regAppSubKey = @"Software\DalleTia_Corp\KoryaV15\ChineseSpeaker";
        private const string c_regPosSubKey = @"\Pos";
        private const string c_regPosTopEntry = "MainTop";
        private const string c_regPosLeftEntry = "MainLeft";
        private const string c_regPosWidthEntry = "MainWidth";
        private const string c_regPosHeightEntry = "MainHeight";
        private const string c_regPrefSubKey = @"\Pref";
        private const string c_regPrefRateEntry = "Rate";
        private const string c_regPrefVolumeEntry = "Volume";
        /// <summary>
        /// A separate key from which only the speed value is read; nothing here writes to it.
        /// </summary>
        private const string cSubKey_Speed = @"Software\DalleTia_Corp\KoryaV15\LVAgent\Speed";
        private const string cValue_WPM_E = "WordsPerMinuteE";
        /// <summary>
        /// The ProgID searched for among the loaded types to decide whether the conversion engine
        /// is created.
        /// </summary>
        private const string kProgID_ChineseEngine = "K15CtCsTranslationEngine.TranslationEngine";
        #endregion

        #region private field
        /// <summary>
        /// Created in ChineseSpeakerForm_Load; speaking, polling and stopping all go through this
        /// one voice.
        /// </summary>
        private SpVoiceClass m_SpVoice = null;
        /// <summary>
        /// Stays null unless the engine's ProgID was found at load; m_transPrefs is set only
        /// together with it.
        /// </summary>
        private LVCtCsTranslationEngineLib.TranslationEngineClass m_engineCtCs = null;
        private LVCtCsTranslationEngineLib.TranslationPreferences m_transPrefs = null;

        /// <summary>
        /// m_textChinese holds the current line as received; m_textCs holds the text actually
        /// spoken, either converted from it or copied.
        /// </summary>
        private string m_textChinese = null;
        private string m_textCs = null;
        /// <summary>
        /// The LANGID string put into the LANG tag; an unrecognised pair leaves the previous value,
        /// which is null at first.
        /// </summary>
        private string m_language = null;

        /// <summary>
        /// m_rate is the raw speed value read from the registry; m_longRate is the rate handed to
        /// the voice, derived from it in LoadPref or taken from the settings dialog.
        /// </summary>
        private int m_rate = 0;
        private long m_longRate = 0;

        /// <summary>
        /// m_speaking is true from a Speak call until the voice reports done or speech is stopped;
        /// m_modal is true while the settings dialog is open.
        /// </summary>
        private bool m_speaking = false;
        private bool m_translating = false;
        private bool m_modal = false;

        /// <summary>
        /// data holds the raw pieces of the split text; m_lines keeps only the non-empty ones, and
        /// m_lineIndex points at the line being spoken.
        /// </summary>
        private String[] data;
        private List<String> m_lines;
        private int m_lineIndex;
        #endregion

        #region IKoryaAppletInterface メンバ
        /// <summary>
        /// Returns at once after recording the command, LANGID and text, because BeginInvoke queues
        /// DoCommand on the form's thread; any exception is swallowed, and the call is ignored
        /// while the settings dialog is open.
        /// </summary>
        public void SetCommandParam(int lCommand, string strCommand, string pair, string style)
        {
            if (m_modal)
            {
                return;
            }

            try
            {
                m_commnad = lCommand;
                switch (pair)
                {
                    case "English":
                        m_language = "409";
                        break;
                    case "Chinese":
                        m_language = "804";
                        break;
                    case "Japanese":
                        m_language = "411";
                        break;
                    default:
                        break;
                }
                // Line breaks become single LFs, and doubled ones are merged in a single pass, so
                // three in a row still leave two; DoCommand drops the empty piece this leaves.
                m_textChinese = strCommand.Replace("\r\n", "\n").Replace("\n\n", "\n");
                this.BeginInvoke(new InvokeDelegate(DoCommand));
            }
            catch
            {
            }
        }
        #endregion        
        /// <summary>
        /// Clears the display, stops any current speech and resets the line list, then exits on
        /// command 0 or starts reading on command 1; any other command leaves the form idle, and
        /// any exception ends the command silently.
        /// </summary>
        private void DoCommand()
        {
            try
            {
                tbChinese.Text = String.Empty;
                StopSpeechCommand();

                if (m_lines == null)
                {
                    m_lines = new List<String>();
                }
                // A new text replaces the lines of the previous one and is read from its first line.
                m_lines.Clear();
                m_lineIndex = 0;

                switch (m_commnad)
                {
                    case 0:
                        ExitCommand();
                        break;
                    case 1:
                        if (!String.IsNullOrEmpty(m_textChinese))
                        {
                            // Multi-line text is read line by line through m_lines; text with no
                            // newline is spoken in one go and leaves m_lines empty, which
                            // tmSpeech_Tick treats as the end once the voice is done.
                            if (m_textChinese.Contains("\n"))
                            {
                                // Only one trailing LF is cut. For the sample in button1_Click
                                // this leaves three empty pieces and two sentences after Split, so
                                // m_lines gets two lines.
                                if (m_textChinese.EndsWith("\n"))
                                {
                                    m_textChinese = m_textChinese.Substring(0, m_textChinese.Length - 1);
                                }

                                data = m_textChinese.Split('\n');
                                foreach (String s in data)
                                {
                                    // If every piece is empty, m_lines stays empty, the indexing
                                    // below throws, and the catch ends the command with nothing
                                    // spoken.
                                    if (s.Length > 0)
                                    {
                                        m_lines.Add(s);
                                    }
                                }

                                // Only line m_lines[m_lineIndex] is spoken here. Each following
                                // line is started by tmSpeech_Tick when the previous one finishes.
                                tbChinese.Text = m_lines[m_lineIndex];

                                // English and Japanese lines are spoken unchanged; for Chinese or
                                // an unset language the line goes through ConvertCtCs, which fills
                                // m_textCs.
                                if ((m_language == "409") | (m_language == "411"))
                                {
                                    m_textCs = m_lines[m_lineIndex];
                                }
                                else
                                {
                                    m_textChinese = m_lines[m_lineIndex];
                                    ConvertCtCs();
                                }

                                SpeechText();
                            }
                            else
                            {
                                tbChinese.Text = m_textChinese;
                                if ((m_language == "409") | (m_language == "411"))
                                {
                                    m_textCs = m_textChinese;
                                }
                                else
                                {
                                    ConvertCtCs();
                                }
                                SpeechText();
                            }
                        }
                        break;
                }
            }
            catch
            {
            }
        }

        public delegate void InvokeDelegate();

        /// <summary>
        /// Defaults to 1, which means reading; SetCommandParam overwrites it with each command.
        /// </summary>
        private int m_commnad = 1;

        /// <summary>
        /// The voice volume, 50 until the registry or the settings dialog sets it; the dialog's
        /// track bar spans 0 to 100.
        /// </summary>
        private int m_volume = 50;

        /// <summary>
        /// True until ChineseSpeakerForm_Load finishes; while it is set, closing is cancelled,
        /// ExitCommand does nothing and the stop button stays disabled.
        /// </summary>
        private bool m_loading = true;

        public ChineseSpeakerForm()
        {
            InitializeComponent();
        }

        #region Form events
        /// <summary>
        /// A missing key leaves the current values, and a missing entry falls back to the value
        /// passed as its default.
        /// </summary>
        private void LoadPref()
        {
            RegistryKey key = Registry.CurrentUser.OpenSubKey(c_regAppSubKey + c_regPosSubKey);
            if (key != null)
            {
                Top = (int)key.GetValue(c_regPosTopEntry, Top);
                Left = (int)key.GetValue(c_regPosLeftEntry, Left);
                Width = (int)key.GetValue(c_regPosWidthEntry, Width);
                Height = (int)key.GetValue(c_regPosHeightEntry, Height);
                key.Close();
            }

            key = Registry.CurrentUser.OpenSubKey(cSubKey_Speed);
            if (key != null)
            {
                m_rate = (int)key.GetValue(cValue_WPM_E, m_rate);
                // Maps the speed value linearly onto the voice rate, truncating toward zero: 50
                // gives -10, 115 gives 0 and 180 gives 10.
                m_longRate = (long)(((m_rate - 50.0) / 130.0) * 20.0) - 10;
                key.Close();
            }

            key = Registry.CurrentUser.OpenSubKey(c_regAppSubKey + c_regPrefSubKey);
            if (key != null)
            {
                m_volume = (int)key.GetValue(c_regPrefVolumeEntry, m_volume);
                key.Close();
            }
        }

        /// <summary>
        /// CreateSubKey opens the keys or creates them, so the first save makes them.
        /// </summary>
        private void SavePref()
        {
            RegistryKey key = Registry.CurrentUser.CreateSubKey(c_regAppSubKey + c_regPosSubKey);
            if (key != null)
            {
                // When the window is maximised or minimised, RestoreBounds supplies the
                // normal-state bounds, so the next LoadPref restores the normal size.
                if (WindowState == FormWindowState.Normal)
                {
                    key.SetValue(c_regPosTopEntry, Top);
                    key.SetValue(c_regPosLeftEntry, Left);
                    key.SetValue(c_regPosWidthEntry, Width);
                    key.SetValue(c_regPosHeightEntry, Height);
                }
                else
                {
                    key.SetValue(c_regPosTopEntry, this.RestoreBounds.Top);
                    key.SetValue(c_regPosLeftEntry, this.RestoreBounds.Left);
                    key.SetValue(c_regPosWidthEntry, this.RestoreBounds.Width);
                    key.SetValue(c_regPosHeightEntry, this.RestoreBounds.Height);
                }
                key.Close();
            }

            key = Registry.CurrentUser.CreateSubKey(c_regAppSubKey + c_regPrefSubKey);
            if (key != null)
            {
                key.SetValue(c_regPrefRateEntry, m_rate);
                key.SetValue(c_regPrefVolumeEntry, m_volume);
                key.Close();
            }
        }
        #endregion

        #region event handlers
        /// <summary>
        /// Subscribed in InitializeComponent, so it runs before any Load handler added after
        /// construction; the voice, engine and preferences are ready and m_loading is cleared
        /// before such a handler passes in a command.
        /// </summary>
        private void ChineseSpeakerForm_Load(object sender, EventArgs e)
        {
            m_SpVoice = new SpVoiceClass();

            // The conversion engine is created only if a class carrying its ProgID is loaded.
            // Otherwise m_engineCtCs stays null and ConvertCtCs passes the text on unconverted.
            if (AppDomain.CurrentDomain.GetAssemblies().Where(a => !a.IsDynamic).SelectMany(a => a.GetExportedTypes()).Any(t => ((System.Runtime.InteropServices.ProgIdAttribute[])t.GetCustomAttributes(typeof(System.Runtime.InteropServices.ProgIdAttribute), false)).Any(p => p.Value == kProgID_ChineseEngine)))
            {
                m_engineCtCs = new LVCtCsTranslationEngineLib.TranslationEngineClass();
                m_transPrefs = (LVCtCsTranslationEngineLib.TranslationPreferences)m_engineCtCs.GetDefaultPreferences();
            }

            LoadPref();

            m_loading = false;

            UpdateControl();
        }

        private void ChineseSpeakerForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (m_loading)
            {
                e.Cancel = true;
                return;
            }

            if (m_speaking)
            {
                StopSpeechCommand();
            }

            if (m_translating)
            {
                StopTranslateCommand();
            }

            SavePref();
        }

        /// <summary>
        /// The stop button is enabled only while speaking, and never during load.
        /// </summary>
        private void UpdateControl()
        {
            if (m_loading)
            {
                btStopSpeech.Enabled = false;
                return;
            }

            btStopSpeech.Enabled = m_speaking;
        }

        private void ChineseSpeakerForm_Resize(object sender, EventArgs e)
        {
        }

        #region speech

        private void btSpeech_Click(object sender, EventArgs e)
        {
            SpeechText();
        }

        /// <summary>
        /// Does nothing when m_textCs is null or empty. Rate and volume are applied before every
        /// line, so a change made in the settings dialog takes effect from the next line. Speak
        /// returns at once because of the async flag, and tmSpeech then watches for the end.
        /// </summary>
        private void SpeechText()
        {
            try
            {
                if (!String.IsNullOrEmpty(m_textCs))
                {
                    if (IsSpeaking())
                    {
                        StopSpeechCommand();
                    }

                    // The SAPI LANG tag asks the voice to speak this text in the language given by
                    // m_language.
                    String str = "<LANG LANGID=\"" + m_language + "\">" + m_textCs + "</LANG>";
                    m_SpVoice.Rate = (int)m_longRate;
                    m_SpVoice.Volume = m_volume;
                    m_SpVoice.Speak(str, SpeechVoiceSpeakFlags.SVSFlagsAsync);
                    m_speaking = true;
                    UpdateControl();
                    tmSpeech.Start();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Does nothing while the voice is still running. When it is done, the next line is shown,
        /// converted if needed and spoken. After the last line, or after text read in one go, the
        /// timer stops and the form closes.
        /// </summary>
        private void tmSpeech_Tick(object sender, EventArgs e)
        {
            try
            {
                SPVOICESTATUS status;
                String str;

                m_SpVoice.GetStatus(out status, out str);

                System.Diagnostics.Trace.WriteLine("dwRunningState:" + status.dwRunningState.ToString());

                if (status.dwRunningState == (uint)SpeechLib.SpeechRunState.SRSEDone)
                {
                    if (m_lines.Count > 0)
                    {
                        if (m_lineIndex < m_lines.Count - 1)
                        {
                            m_lineIndex++;
                            tbChinese.Text = m_lines[m_lineIndex];

                            if ((m_language == "409") | (m_language == "411"))
                            {
                                m_textCs = m_lines[m_lineIndex];
                            }
                            else
                            {
                                m_textChinese = m_lines[m_lineIndex];
                                ConvertCtCs();
                            }

                            SpeechText();
                        }
                        else
                        {
                            m_lines.Clear();
                            tmSpeech.Stop();
                            m_speaking = false;
                            UpdateControl();
                            Close();
                        }
                    }
                    else
                    {
                        tmSpeech.Stop();
                        m_speaking = false;
                        UpdateControl();
                        Close();
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Reports the flag kept by this form, not the voice's own state.
        /// </summary>
        private bool IsSpeaking()
        {
            return m_speaking;
        }
        #endregion

        #endregion        

        #region buttton events
        /// <summary>
        /// Stops speech, then closes the form through ExitCommand.
        /// </summary>
        private void btStopSpeech_Click(object sender, EventArgs e)
        {
            StopSpeechCommand();
            ExitCommand();
        }

        /// <summary>
        /// Opens the settings dialog with the current volume and rate; OK takes its values for
        /// the lines that follow. The suite's commands are ignored while it is open.
        /// </summary>
        private void btSetting_Click(object sender, EventArgs e)
        {
            m_modal = true;
            using (SettingForm dialog = new SettingForm())
            {
                dialog.Volume = m_volume;
                // The dialog works in voice-rate units, so m_longRate is passed in rather than the
                // raw speed value.
                dialog.Rate = (int)m_longRate;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    m_volume = dialog.Volume;
                    m_longRate = dialog.Rate;
                }
            }
            m_modal = false;
        }

        /// <summary>
        /// Acts only while m_speaking is set; Speak with null text and the purge flag discards what
        /// the voice is saying and anything it has queued.
        /// </summary>
        private void StopSpeechCommand()
        {
            try
            {
                if (IsSpeaking())
                {
                    m_SpVoice.Speak(null, SpeechVoiceSpeakFlags.SVSFPurgeBeforeSpeak);
                    // No line follows the purged one until speech is started again.
                    tmSpeech.Stop();
                    m_speaking = false;
                    UpdateControl();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Close raises FormClosing, which repeats the stop checks and saves the preferences.
        /// </summary>
        private void ExitCommand()
        {
            if (m_loading)
            {
                return;
            }

            if (m_speaking)
            {
                StopSpeechCommand();
            }

            if (m_translating)
            {
                StopTranslateCommand();
            }

            this.Close();
        }
        #endregion

        #region private methods

        /// <summary>
        /// Returns false only when the engine throws; m_textCs then keeps the unconverted copy made
        /// first.
        /// </summary>
        private bool ConvertCtCs()
        {
            // Without the engine, or when it fails, the line is spoken as it came.
            m_textCs = m_textChinese;
            try
            {
                if (m_engineCtCs != null)
                {
                    m_transPrefs.set_Preference("NotReplacePhrase", "1");
                    m_engineCtCs.Preferences = m_transPrefs;
                    m_textCs = m_engineCtCs.Translate(m_textChinese);
                }
            }
            catch
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Sets the displayed text from any thread, calling itself again synchronously on the
        /// form's thread when invoked from another one.
        /// </summary>
        private void SetText(string str)
        {
            if (this.InvokeRequired)
            {
                this.Invoke(new SetTextDelegate(SetText), new object[] { str });
                return;
            }

            tbChinese.Text = str;
        }

        private void StopTranslateCommand()
        {
        }
        #endregion

        /// <summary>
        /// Feeds a fixed English sample straight to DoCommand, so the newline merging in
        /// SetCommandParam is skipped.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            m_textChinese = "\n\n\nAlice found a tiny bottle. She ventured to taste it.\nIt was very nice. She soon finished it off. And then\n";
            m_language = "409";
            DoCommand();
        }
        public delegate void SetTextDelegate(string str);        
    }
}
