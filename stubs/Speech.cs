// Stand-in for SAPI (SpeechLib), handing on to espeak-ng. The voice comes from the text's
// LANG tag (409 English, 804 Mandarin, 411 Japanese). There is no sound card here: when the
// environment variable SPEECH_WAV_DIR names a folder, each utterance is written there as a WAV.
// Rate (-10..10, 0 normal) and Volume (0..100) become espeak-ng's speed and amplitude.
using System;
using System.Diagnostics;
using System.IO;
using System.Text.RegularExpressions;

namespace SpeechLib
{
    [Flags]
    public enum SpeechVoiceSpeakFlags { SVSFDefault = 0, SVSFlagsAsync = 1, SVSFPurgeBeforeSpeak = 2 }

    public enum SpeechRunState { SRSEDone = 1, SRSEIsSpeaking = 2 }

    public struct SPVOICESTATUS
    {
        public uint dwRunningState;
    }

    public class SpVoiceClass
    {
        static int sUtterances;
        Process fSpeaking;

        public int Rate { get; set; }
        public int Volume { get; set; } = 100;

        /// <summary>Speaks the text and returns at once; a purge stops the utterance under way.</summary>
        public int Speak(string text, SpeechVoiceSpeakFlags flags)
        {
            if ((flags & SpeechVoiceSpeakFlags.SVSFPurgeBeforeSpeak) != 0 && fSpeaking != null && !fSpeaking.HasExited)
            {
                fSpeaking.Kill();
            }
            if (string.IsNullOrEmpty(text)) return 0;

            Match lang = Regex.Match(text, "<LANG LANGID=\"([0-9A-Fa-f]+)\">");
            string voice = !lang.Success ? "en" : lang.Groups[1].Value == "804" ? "cmn" : lang.Groups[1].Value == "411" ? "ja" : "en";
            var start = new ProcessStartInfo("espeak-ng") { UseShellExecute = false, RedirectStandardError = true };
            // SAPI's rate 10 speaks three times as fast as normal, -10 a third as fast.
            start.Arguments = "-v " + voice + " -s " + (int)(175 * Math.Pow(3, Rate / 10.0)) + " -a " + Volume;
            string folder = Environment.GetEnvironmentVariable("SPEECH_WAV_DIR");
            if (!string.IsNullOrEmpty(folder))
            {
                Directory.CreateDirectory(folder);
                string name = DateTime.Now.Ticks + "-" + System.Threading.Interlocked.Increment(ref sUtterances) + ".wav";
                start.Arguments += " -w \"" + Path.Combine(folder, name) + "\"";
            }
            start.Arguments += " \"" + Regex.Replace(text, "<[^>]*>", "").Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
            fSpeaking = Process.Start(start);
            return 0;
        }

        /// <summary>Reports done once the utterance has ended.</summary>
        public void GetStatus(out SPVOICESTATUS status, out string bookmark)
        {
            status.dwRunningState = (uint)(fSpeaking == null || fSpeaking.HasExited ? SpeechRunState.SRSEDone : SpeechRunState.SRSEIsSpeaking);
            bookmark = "";
        }
    }
}
