/*
 * Checks that CommonLibrary's add-in launch calls start external applets with the expected
 * arguments, reading the launches from captured standard error, which should hold lines like
 * "started <pid>: <command>". Each test builds a fresh library through Library(), and Dispose
 * kills every pid found in that log, then restores standard error.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text.RegularExpressions;
using AddinCommonLibrary;
using Xunit;

/// <summary>The suite's stand-in starts this project's applets as the add-in asks for them.</summary>
public class SuiteJoinTests : SuiteTest
{
    readonly StringWriter suite = new StringWriter();

    /// <summary>
    /// Redirecting in the constructor means standard error is captured before any test launches an
    /// applet.
    /// </summary>
    public SuiteJoinTests() { Console.SetError(suite); }

    public override void Dispose()
    {
        foreach (Match started in Regex.Matches(suite.ToString(), @"started (\d+):"))
        {
            // Either exception is ignored, since the process may already have exited or its pid
            // may no longer exist.
            try { Process.GetProcessById(int.Parse(started.Groups[1].Value)).Kill(); } catch (ArgumentException) { } catch (InvalidOperationException) { }
        }
        Console.SetError(new StreamWriter(Console.OpenStandardError()) { AutoFlush = true });
        Environment.SetEnvironmentVariable("SPEECH_WAV_DIR", null);
        base.Dispose();
    }

    static CommonLibrary Library()
    {
        var lib = new CommonLibrary();
        lib.LoadEngineStatus("TestJoin");
        lib.InitializeEngines(false);
        lib.InitializeStyles();
        return lib;
    }

    [Fact]
    public void SpeechReadsEachLineWithTheSpeechApplet()
    {
        string wavs = Path.Combine(Path.GetTempPath(), "join-" + Guid.NewGuid());
        Environment.SetEnvironmentVariable("SPEECH_WAV_DIR", wavs);
        Assert.True(Library().LaunchAddinSpeech("漢語說話\n天氣很好"));
        DateTime end = DateTime.Now.AddSeconds(30);
        while ((!Directory.Exists(wavs) || Directory.GetFiles(wavs).Length < 2) && DateTime.Now < end) System.Threading.Thread.Sleep(100);
        Assert.Equal(2, Directory.GetFiles(wavs, "*.wav").Length);
    }

    [Fact]
    public void SpeechSelectsTheLanguageOfTheText()
    {
        CommonLibrary lib = Library();
        lib.LaunchAddinSpeech("こんにちは、漢字");
        lib.LaunchAddinSpeech("漢語");
        lib.LaunchAddinSpeech("hello");
        // Text mixing kana with kanji is expected to map to Japanese, and kanji alone to Chinese.
        Assert.Contains("ChineseSpeaker.exe\" \"1\" \"こんにちは、漢字\" \"Japanese\" \"\"", suite.ToString());
        Assert.Contains("\"漢語\" \"Chinese\"", suite.ToString());
        Assert.Contains("\"hello\" \"English\"", suite.ToString());
    }

    [Fact]
    public void SearchTranslationStartsTheSearchTranslatorWithTheCommand()
    {
        Assert.True(Library().LaunchSearchTranslation("東京"));
        int pid = int.Parse(Regex.Match(suite.ToString(), @"started (\d+): .*SearchTranslator\.exe").Groups[1].Value);
        string commandLine = "";
        // Polls /proc for up to about 5 seconds (50 tries, 100 ms apart), so this test works only
        // on Linux.
        for (int i = 0; i < 50 && !commandLine.Contains("SearchTranslator.exe"); i++, System.Threading.Thread.Sleep(100))
        {
            // The NUL-separated arguments become space-separated, which is why the expected string
            // ends with a space.
            commandLine = File.ReadAllText("/proc/" + pid + "/cmdline").Replace('\0', ' ');
        }
        Assert.EndsWith("SearchTranslator.exe 0 東京 English to Japanese Standard ", commandLine);
    }
}
