/*
 * Tests the shared library: engine status saved per registry subkey, the lists of pairs, sources,
 * targets and styles, synchronous translation, the cancel dialog and launches into the suite.
 * SuiteTest clears SUITE_PAIRS before and after each test, and UsePairs points it at a pairs file
 * for that test. SuiteReports captures what the suite writes to standard error. Parallel runs are
 * turned off for the whole assembly because the tests share environment variables, Console.Error,
 * registry keys and Application.OpenForms.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using AddinCommonLibrary;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>Sets the suite's installed pairs for a test and puts the default back after it.</summary>
public abstract class SuiteTest : IDisposable
{
    /// <summary>
    /// With the variable cleared, the library sees the default suite of two pairs, as
    /// TwoPairsGiveTheFixedListWithUINames checks.
    /// </summary>
    protected SuiteTest() { Environment.SetEnvironmentVariable("SUITE_PAIRS", null); }

    /// <summary>
    /// The value can be a bare file name such as "suite-pairs-many.txt" or a full temporary path.
    /// </summary>
    protected static void UsePairs(string file) { Environment.SetEnvironmentVariable("SUITE_PAIRS", file); }

    /// <summary>
    /// This is virtual so that a derived class can free its own form and keys first and then call
    /// the base.
    /// </summary>
    public virtual void Dispose() { Environment.SetEnvironmentVariable("SUITE_PAIRS", null); }

    /// <summary>What the suite's stand-in reports on standard error while the action runs.</summary>
    protected static string SuiteReports(Action action)
    {
        // Standard error goes into this writer while the action runs.
        var reports = new System.IO.StringWriter();
        Console.SetError(reports);
        try
        {
            action();
        }
        finally
        {
            // This runs in finally, so standard error is restored even when an assert inside the
            // action throws. AutoFlush keeps later output from waiting in a buffer.
            Console.SetError(new System.IO.StreamWriter(Console.OpenStandardError()) { AutoFlush = true });
        }
        return reports.ToString();
    }
}

public class CommonLibraryTests : SuiteTest
{
    /// <summary>
    /// The trailing backslash lets a subkey name be appended directly.
    /// </summary>
    const string StatusKey = @"Software\DalleTia_Corp\KoryaV15\Addin2007\";

    /// <summary>
    /// Returns a new library with its status loaded from that subkey.
    /// </summary>
    static CommonLibrary Loaded(string subkey)
    {
        var lib = new CommonLibrary();
        lib.LoadEngineStatus(subkey);
        return lib;
    }

    [Fact]
    public void EngineStatusIsSavedPerSubkeyWithDefaultsOnFirstRun()
    {
        // Both subkeys are deleted so the first load sees the defaults.
        Registry.CurrentUser.DeleteSubKeyTree(StatusKey + "TestA", false);
        Registry.CurrentUser.DeleteSubKeyTree(StatusKey + "TestB", false);
        CommonLibrary lib = Loaded("TestA");
        Assert.Equal("English to Japanese", lib.CurrentEnginePair);
        Assert.Equal("", lib.CurrentEngineStyle);

        lib.CurrentEnginePair = "Japanese to English";
        lib.CurrentEngineSource = "Japanese";
        lib.CurrentEngineTarget = "English";
        lib.CurrentEngineStyle = "Business";
        lib.SaveEngineStatus("TestA");

        CommonLibrary again = Loaded("TestA");
        Assert.Equal("Japanese to English", again.CurrentEnginePair);
        Assert.Equal("Japanese", again.CurrentEngineSource);
        Assert.Equal("Business", again.CurrentEngineStyle);
        // Saving under TestA leaves TestB alone, so TestB still loads the default pair.
        Assert.Equal("English to Japanese", Loaded("TestB").CurrentEnginePair);
    }

    [Fact]
    public void TwoPairsGiveTheFixedListWithUINames()
    {
        CommonLibrary lib = Loaded("TestTwo");
        Assert.True(lib.InitializeEngines(false));
        Assert.Equal(2, lib.EnginePairCount);
        // Index 1 in the two-pair list is the Japanese-to-English pair, and source 0 is English.
        Assert.Equal("日本語→英語", lib.GetEnginePairName(1));
        Assert.Equal("英語", lib.GetEngineSourceName(0));
    }

    [Fact]
    public void ManyPairsReplaceASavedPairWithoutEngineByTheFirstAvailable()
    {
        UsePairs("suite-pairs-many.txt");
        CommonLibrary lib = Loaded("TestMany");
        // A saved pair with no engine is replaced by the first available pair, English to
        // Japanese.
        lib.CurrentEnginePair = "Korean to Russian";
        Assert.True(lib.InitializeEngines(false));
        Assert.True(lib.EnginePairCount > 2);
        Assert.Equal("English to Japanese", lib.CurrentEnginePair);
        Assert.Equal("Japanese", lib.CurrentEngineTarget);
        Assert.Equal("フランス語", lib.GetEngineTargetName(2));
        // French to Japanese has no direct engine but goes through English.
        lib.SetEngineSourceIndex(2);
        Assert.Equal("French to Japanese", lib.CurrentEnginePair);
        Assert.True(lib.EngineAvailable);
    }

    [Fact]
    public void StylesChooseTheFirstAndAPairChangeClearsTheStyle()
    {
        CommonLibrary lib = Loaded("TestStyles");
        lib.InitializeEngines(false);
        // Style initialization picks the first style, Standard.
        Assert.True(lib.InitializeStyles());
        Assert.Equal("Standard", lib.CurrentEngineStyle);
        Assert.Equal("一般", lib.GetEngineStyleName(lib.SelectedEngineStyle));

        lib.SetEngineStyleIndex(1);
        // With English as the source, target index 0 gives English to English. That pair has no
        // engine, so the style is cleared. Initializing styles still succeeds, with zero styles.
        lib.SetEngineTargetIndex(0);
        Assert.Equal("English to English", lib.CurrentEnginePair);
        Assert.Equal("", lib.CurrentEngineStyle);
        Assert.False(lib.EngineAvailable);
        Assert.True(lib.InitializeStyles());
        Assert.Equal(0, lib.EngineStyleCount);
    }

    [Fact]
    public void SyncTranslateUsesTheCurrentPairAndReportsAFailure()
    {
        CommonLibrary lib = Loaded("TestTranslate");
        lib.InitializeEngines(false);
        // Known words are replaced and the rest is kept: "hello" and "world" are translated, while
        // "brave", the comma and the "!" pass through.
        Assert.Equal("こんにちは, brave 世界!", lib.SyncTranslate("hello, brave world!"));
        lib.SetEnginePairIndex(1);
        Assert.Equal("book cat", lib.SyncTranslate("本 猫"));

        // With a pair that has no engine, the result is an empty string.
        lib.CurrentEnginePair = "Korean to Russian";
        Assert.Equal("", lib.SyncTranslate("text"));
        Assert.True(lib.IsTranslationOK());
    }

    [Fact]
    public void CancelDialogReportsACancel()
    {
        CommonLibrary lib = Loaded("TestCancel");
        lib.InitializeEngines(false);
        Assert.True(lib.ShowCancelDialog());
        Assert.False(lib.IsCancel());
        // The dialog's title is the display name of the current pair. Single throws unless exactly
        // one such window is open. Its first control is clicked as the cancel button.
        Form dialog = Application.OpenForms.Cast<Form>().Single(f => f.Text == "英語→日本語");
        ((Button)dialog.Controls[0]).PerformClick();
        Assert.True(lib.IsCancel());
        // Hiding the dialog keeps it out of Application.OpenForms for the tests that follow.
        Assert.True(lib.HideCancelDialog());
    }

    [Fact]
    public void AgentSpeechIsEnabledWhenTheAgentIsThere()
    {
        Assert.True(new CommonLibrary().AgentSpeechEnabled);
    }

    [Fact]
    public void LaunchesReachTheSuiteWithTheCurrentPairAndStyle()
    {
        CommonLibrary lib = Loaded("TestLaunch");
        lib.InitializeEngines(false);
        lib.InitializeStyles();
        string reports = SuiteReports(() =>
        {
            Assert.True(lib.LaunchDictionaryViewer("word"));
            Assert.True(lib.LaunchStyleManager(""));
        });
        // The launch line carries command 0, the word, and the current pair and style.
        Assert.Contains("launch K15DictionaryBrowserLight.Application command=0 text=word pair=English to Japanese style=Standard", reports);
        Assert.Contains("style manager pair=English to Japanese style=Standard", reports);
    }

    [Fact]
    public void HtmlHelpFailsWithoutTheInstallFolder()
    {
        // With no install folder to resolve against, launching help returns false.
        Assert.False(new CommonLibrary().LaunchHtmlHelp(@"\K15ad_outlook.chm", "top.htm"));
    }
}
