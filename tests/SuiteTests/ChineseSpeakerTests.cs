using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using DalleTia.ChineseSpeaker;
using DalleTia.Interfaces;
using Microsoft.Win32;
using Xunit;

public class ChineseSpeakerTests : IDisposable
{
    const string AppKey = @"Software\DalleTia_Corp\KoryaV15\ChineseSpeaker";
    readonly string wavFolder = Path.Combine(Path.GetTempPath(), "speaker-" + Guid.NewGuid());

    public ChineseSpeakerTests() { Environment.SetEnvironmentVariable("SPEECH_WAV_DIR", wavFolder); }

    public void Dispose() { Environment.SetEnvironmentVariable("SPEECH_WAV_DIR", null); }

    internal static T Field<T>(object o, string name)
    {
        return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
    }

    int Utterances { get { return Directory.Exists(wavFolder) ? Directory.GetFiles(wavFolder, "*.wav").Length : 0; } }

    /// <summary>Runs the form as Program.Main does: the command is handed on once it has loaded;
    /// the lines shown in the window are returned when it has closed.</summary>
    static List<string> Run(ChineseSpeakerForm form, int command, string text, string pair, Action afterCommand = null)
    {
        var shown = new List<string>();
        TextBox box = Field<TextBox>(form, "tbChinese");
        box.TextChanged += delegate { if (box.Text != "") shown.Add(box.Text); };
        form.Load += delegate
        {
            ((IKoryaAppletInterface)form).SetCommandParam(command, text, pair, "");
            if (afterCommand != null) form.BeginInvoke(afterCommand);
        };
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
        Run(form, 1, "漢語です", "Japanese");
        Assert.Equal("漢語です", Field<string>(form, "m_textCs"));
        Assert.Equal(1, Utterances);
    }

    [Fact]
    public void CommandZeroClosesTheWindow()
    {
        var form = new ChineseSpeakerForm();
        Assert.Empty(Run(form, 0, "", "Chinese"));
        Assert.True(form.IsDisposed);
        Assert.Equal(0, Utterances);
    }

    [Fact]
    public void StopButtonStopsSpeechAndCloses()
    {
        var form = new ChineseSpeakerForm();
        Run(form, 1, "一\n二\n三", "Chinese", () => Field<Button>(form, "btStopSpeech").PerformClick());
        Assert.True(form.IsDisposed);
        Assert.True(Utterances <= 1);
    }

    [Fact]
    public void BoundsAreRestoredFromTheRegistryAndSavedWithRateAndVolume()
    {
        using (RegistryKey pos = Registry.CurrentUser.CreateSubKey(AppKey + @"\Pos"))
        {
            pos.SetValue("MainTop", 40);
            pos.SetValue("MainLeft", 50);
            pos.SetValue("MainWidth", 320);
            pos.SetValue("MainHeight", 160);
        }
        var form = new ChineseSpeakerForm();
        form.Show();
        Assert.Equal(new System.Drawing.Rectangle(50, 40, 320, 160), form.Bounds);
        form.Left = 70;
        form.Close();
        using (RegistryKey pos = Registry.CurrentUser.OpenSubKey(AppKey + @"\Pos"))
        {
            Assert.Equal(70, pos.GetValue("MainLeft"));
        }
        using (RegistryKey pref = Registry.CurrentUser.OpenSubKey(AppKey + @"\Pref"))
        {
            Assert.Equal(50, pref.GetValue("Volume"));
            Assert.Equal(0, pref.GetValue("Rate"));
        }
    }

    [Fact]
    public void CloseIsCancelledWhileLoading()
    {
        var form = new ChineseSpeakerForm();
        var e = new FormClosingEventArgs(CloseReason.UserClosing, false);
        typeof(ChineseSpeakerForm).GetMethod("ChineseSpeakerForm_FormClosing", BindingFlags.NonPublic | BindingFlags.Instance)
            .Invoke(form, new object[] { form, e });
        Assert.True(e.Cancel);
    }

    [Fact]
    public void SettingsDialogCopiesTheTrackBarsOnOkOnly()
    {
        foreach (string button in new[] { "btCancel", "btOk" })
        {
            var dialog = new SettingForm { Volume = 30, Rate = -5 };
            dialog.Show();
            Assert.Equal(-5, Field<TrackBar>(dialog, "tkRate").Value);
            Field<TrackBar>(dialog, "tkVolume").Value = 80;
            Field<Button>(dialog, button).PerformClick();
            Assert.Equal(button == "btOk" ? 80 : 30, dialog.Volume);
            dialog.Dispose();
        }
    }
}
