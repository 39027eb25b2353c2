/*
 * Drives the speech form through its applet interface on a real message loop and checks what it
 * shows, speaks, stores and closes. Each test gets its own temporary folder, named in
 * SPEECH_WAV_DIR, and counts the .wav files that appear there as the number of lines spoken.
 * Before each test the constructor deletes the saved preferences and the speed setting from the
 * current user's registry. Run hooks the text box and the Load event, hands over the command once
 * the form has loaded, can post a follow-up action, and ends the loop after 30 seconds if the form
 * never closes. Private controls and fields are read by name through Field, which the other test
 * classes use as well.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DalleTia.ChineseSpeaker;
using DalleTia.Interfaces;
using Microsoft.Win32;
using SpeechLib;
using Xunit;

public class ChineseSpeakerTests : IDisposable
{
    /// <summary>
    /// Root of the form's own registry settings; the tests use its Pref and Pos subkeys.
    /// </summary>
    const string AppKey = @"Software\DalleTia_Corp\KoryaV15\ChineseSpeaker";
    /// <summary>
    /// Speed setting that the settings dialog test seeds.
    /// </summary>
    const string SpeedKey = @"Software\DalleTia_Corp\KoryaV15\LVAgent\Speed";
    /// <summary>
    /// The GUID makes the folder unique to each test instance, so Utterances counts only the files
    /// from this test.
    /// </summary>
    readonly string wavFolder = Path.Combine(Path.GetTempPath(), "speaker-" + Guid.NewGuid());

    public ChineseSpeakerTests()
    {
        // This is set before any form is built, so each form the test creates uses this test's
        // folder.
        Environment.SetEnvironmentVariable("SPEECH_WAV_DIR", wavFolder);
        // The false argument means a missing key is not an error. Only Pref is deleted here, so a
        // saved window position stays from one run to the next.
        Registry.CurrentUser.DeleteSubKeyTree(AppKey + @"\Pref", false);
        Registry.CurrentUser.DeleteSubKeyTree(SpeedKey, false);
    }

    public void Dispose() { Environment.SetEnvironmentVariable("SPEECH_WAV_DIR", null); }

    /// <summary>
    /// Reads a private instance field by name. A wrong name makes GetField return null, and the
    /// call then fails. A field of another type makes the cast throw.
    /// </summary>
    internal static T Field<T>(object o, string name)
    {
        return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
    }

    /// <summary>
    /// Returns 0 while the folder does not exist yet, which is the case when nothing has been
    /// spoken.
    /// </summary>
    int Utterances { get { return Directory.Exists(wavFolder) ? Directory.GetFiles(wavFolder, "*.wav").Length : 0; } }

    /// <summary>Runs the form as Program.Main does: the command is handed on once it has loaded;
    /// the lines shown in the window are returned when it has closed.</summary>
    static List<string> Run(ChineseSpeakerForm form, int command, string text, string pair, Action afterCommand = null)
    {
        var shown = new List<string>();
        TextBox box = Field<TextBox>(form, "tbChinese");
        // Empty text is not recorded, so a cleared box adds no entry. Only the lines the window
        // shows are collected.
        box.TextChanged += delegate { if (box.Text != "") shown.Add(box.Text); };
        form.Load += delegate
        {
            ((IKoryaAppletInterface)form).SetCommandParam(command, text, pair, "");
            // BeginInvoke posts the action to the message loop, so it runs after Load has returned
            // and the command has started, not inside Load.
            if (afterCommand != null) form.BeginInvoke(afterCommand);
        };
        // This timer ticks on the UI thread. If the form never closes, ExitThread ends
        // Application.Run after 30 s, so the test fails on its asserts instead of hanging.
        var timeout = new Timer { Interval = 30000 };
        timeout.Tick += delegate { Application.ExitThread(); };
        timeout.Start();
        Application.Run(form);
        timeout.Dispose();
        return shown;
    }

    [Fact]
    public void ReadsEachLineConvertedToSimplifiedAndClosesAfterTheLast()
    {
        var form = new ChineseSpeakerForm();
        // The text starts with CRLF, has blank lines between the two lines and ends with LF. Only
        // the two lines that have text are shown and spoken (2 wav files). m_textCs holds the last
        // line in simplified form, and the form closes after that line.
        List<string> shown = Run(form, 1, "\r\n漢語說話\r\n\r\n\r\n天氣很好\n", "Chinese");
        Assert.Equal(new[] { "漢語說話", "天氣很好" }, shown);
        Assert.Equal("天气很好", Field<string>(form, "m_textCs"));
        Assert.Equal(2, Utterances);
        Assert.True(form.IsDisposed);
    }

    [Fact]
    public void JapaneseIsSpokenUnconverted()
    {
        var form = new ChineseSpeakerForm();
        // With the Japanese pair, the text goes to the voice exactly as given.
        Run(form, 1, "漢語です", "Japanese");
        Assert.Equal("漢語です", Field<string>(form, "m_textCs"));
        Assert.Equal(1, Utterances);
    }

    [Fact]
    public void CommandZeroClosesTheWindow()
    {
        var form = new ChineseSpeakerForm();
        // Command 0 closes the window without showing or speaking anything.
        Assert.Empty(Run(form, 0, "", "Chinese"));
        Assert.True(form.IsDisposed);
        Assert.Equal(0, Utterances);
    }

    [Fact]
    public void StopButtonStopsSpeechAndCloses()
    {
        var form = new ChineseSpeakerForm();
        // The click is posted after Load, so at most the first line can have been spoken before
        // the stop.
        Run(form, 1, "一\n二\n三", "Chinese", () => Field<Button>(form, "btStopSpeech").PerformClick());
        Assert.True(form.IsDisposed);
        Assert.True(Utterances <= 1);
    }

    [Fact]
    public void ANewTextReplacesTheLinesBeingReadAndAnotherCommandStopsThem()
    {
        var form = new ChineseSpeakerForm();
        var applet = (IKoryaAppletInterface)form;
        // "一" is shown first. The second command, posted after Load, replaces the lines "二" and
        // "三" that were still to come with "四" and "五".
        Assert.Equal(new[] { "一", "四", "五" }, Run(form, 1, "一\n二\n三", "Chinese", () => applet.SetCommandParam(1, "四\n五", "Chinese", "")));

        form = new ChineseSpeakerForm();
        bool openAfterASecond = false;
        // Command 2 stops the reading after the first line but leaves the window open. A
        // one-second timer records that the window is still open and then closes it, so Run
        // returns.
        List<string> shown = Run(form, 1, "六\n七", "Chinese", () =>
        {
            applet = (IKoryaAppletInterface)form;
            applet.SetCommandParam(2, "", "Chinese", "");
            var later = new Timer { Interval = 1000 };
            // Disposing the timer inside its own Tick makes it fire only once.
            later.Tick += delegate { later.Dispose(); openAfterASecond = !form.IsDisposed; form.Close(); };
            later.Start();
        });
        Assert.True(openAfterASecond);
        Assert.Equal(new[] { "六" }, shown);
    }

    [Fact]
    public void BoundsAndVolumeAreRestoredFromTheRegistryAndSavedWithTheRate()
    {
        using (RegistryKey pref = Registry.CurrentUser.CreateSubKey(AppKey + @"\Pref"))
        {
            pref.SetValue("Volume", 30);
        }
        using (RegistryKey pos = Registry.CurrentUser.CreateSubKey(AppKey + @"\Pos"))
        {
            pos.SetValue("MainTop", 40);
            pos.SetValue("MainLeft", 50);
            pos.SetValue("MainWidth", 320);
            pos.SetValue("MainHeight", 160);
        }
        var form = new ChineseSpeakerForm();
        form.Show();
        // The Rectangle arguments are x = MainLeft 50, y = MainTop 40, width 320 and height 160.
        Assert.Equal(new System.Drawing.Rectangle(50, 40, 320, 160), form.Bounds);
        form.Left = 70;
        form.Close();
        using (RegistryKey pos = Registry.CurrentUser.OpenSubKey(AppKey + @"\Pos"))
        {
            // Closing the form writes its current bounds back, so the moved Left of 70 replaces
            // the seeded 50.
            Assert.Equal(70, pos.GetValue("MainLeft"));
        }
        using (RegistryKey pref = Registry.CurrentUser.OpenSubKey(AppKey + @"\Pref"))
        {
            Assert.Equal(30, pref.GetValue("Volume"));
            // The volume is kept at its seeded 30. No speed value was seeded, and the rate is
            // saved as 0.
            Assert.Equal(0, pref.GetValue("Rate"));
        }
    }

    [Fact]
    public void CloseIsCancelledWhileLoading()
    {
        var form = new ChineseSpeakerForm();
        var e = new FormClosingEventArgs(CloseReason.UserClosing, false);
        // The handler is called directly on a form that was never shown or loaded. Cancel is
        // expected to be set while the form is still loading.
        typeof(ChineseSpeakerForm).GetMethod("ChineseSpeakerForm_FormClosing", BindingFlags.NonPublic | BindingFlags.Instance)
            .Invoke(form, new object[] { form, e });
        Assert.True(e.Cancel);
    }

    [Fact]
    public void SettingsDialogOpensFromTheSpeechWindowAndOnlyOkHandsItsValuesToTheVoice()
    {
        using (RegistryKey speed = Registry.CurrentUser.CreateSubKey(SpeedKey))
        {
            // 180 words per minute shows as 10 on the dialog's rate track bar, as the recorded "10
            // 50 True" shows. The volume shows 50 because the constructor deleted the saved
            // preferences.
            speed.SetValue("WordsPerMinuteE", 180);
        }
        var form = new ChineseSpeakerForm();
        var seen = new List<string>();
        var answers = new Queue<string>(new[] { "btCancel", "btOk" });
        SettingForm answered = null;
        // The dialog is modal: a timer plays the person who moves its track bars and answers it.
        var person = new Timer { Interval = 50 };
        person.Tick += delegate
        {
            SettingForm dialog = Application.OpenForms.OfType<SettingForm>().FirstOrDefault();
            // A dialog that is not open yet, was already answered, or is not visible yet is left
            // alone. Keeping a reference to the answered dialog stops the timer from answering the
            // same dialog twice.
            if (dialog == null || dialog == answered || !dialog.Visible) return;
            answered = dialog;
            // Records the rate, the volume and the form's m_modal flag while the dialog is open.
            seen.Add(Field<TrackBar>(dialog, "tkRate").Value + " " + Field<TrackBar>(dialog, "tkVolume").Value + " " + Field<bool>(form, "m_modal"));
            Field<TrackBar>(dialog, "tkRate").Value = -10;
            Field<TrackBar>(dialog, "tkVolume").Value = 20;
            // The queue answers the first dialog with Cancel and the second with OK.
            Field<Button>(dialog, answers.Dequeue()).PerformClick();
        };
        person.Start();
        Button setting = Field<Button>(form, "btSetting");
        // The first click shows a modal dialog, so the second click runs only after that dialog
        // has closed.
        Run(form, 1, "一\n二\n三\n四", "Chinese", () => { setting.PerformClick(); setting.PerformClick(); });
        person.Dispose();
        // Both dialogs start at 10 and 50 because Cancel passed none of the changed track bar
        // values to the voice.
        Assert.Equal(new[] { "10 50 True", "10 50 True" }, seen);
        SpVoiceClass voice = Field<SpVoiceClass>(form, "m_SpVoice");
        Assert.Equal(-10, voice.Rate);
        Assert.Equal(20, voice.Volume);
        Assert.False(Field<bool>(form, "m_modal"));
        // All four lines are still spoken around the two dialogs.
        Assert.Equal(4, Utterances);
    }
}
