/*
 * Tests the search window with its toolstrips of sites, pairs, styles and per-word term buttons.
 * Each test shows a fresh MainForm and reaches its private items by field name through
 * ChineseSpeakerTests.Field. Search types text into the source box and clicks the search button.
 * The constructor resets the saved application settings and deletes the key that holds the
 * English-to-Japanese style names. Dispose frees the last form shown, deletes that key again and
 * clears the pairs file setting. Modal windows are read and closed by a polling timer, because
 * showing them blocks the click that opened them. Other tests cover the registry watcher and the
 * string shortening helper.
 */
using System;
using System.Collections;
using System.Configuration;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DalleTia.Controls;
using DalleTia.SearchTranslator;
using DalleTia.StringUtils;
using Microsoft.Win32;
using Xunit;

public class SearchTranslatorTests : SuiteTest
{
    /// <summary>
    /// Lists the display names of the English-to-Japanese styles; tests write values here to add or
    /// rename a style.
    /// </summary>
    const string EtoJStyles = @"Software\DalleTia_Corp\KoryaV15\CommonPreferences\Translation Engine\Korya2014 E to J Translation Engine 15.5\Name";

    /// <summary>
    /// Holds the form most recently shown, so Dispose can free it even when an assert fails.
    /// </summary>
    MainForm form;

    /// <summary>
    /// The settings class is not public, so its static Default instance is reached through
    /// reflection.
    /// </summary>
    static ApplicationSettingsBase Settings
    {
        get
        {
            Type settings = typeof(MainForm).Assembly.GetType("DalleTia.SearchTranslator.Properties.Settings");
            return (ApplicationSettingsBase)settings.GetProperty("Default").GetValue(null, null);
        }
    }

    public SearchTranslatorTests()
    {
        // Reset puts the persisted values back to their defaults, so settings saved by an earlier
        // test do not carry over.
        Settings.Reset();
        Registry.CurrentUser.DeleteSubKeyTree(EtoJStyles, false);
    }

    public override void Dispose()
    {
        if (form != null) form.Dispose();
        Registry.CurrentUser.DeleteSubKeyTree(EtoJStyles, false);
        base.Dispose();
    }

    MainForm Started()
    {
        // Started replaces the field without disposing the previous form, so a test that starts
        // twice disposes the first form itself.
        form = new MainForm();
        // Show runs Load, which is where the form reads its settings and builds its menus.
        form.Show();
        return form;
    }

    T Item<T>(string name) { return ChineseSpeakerTests.Field<T>(form, name); }

    /// <summary>
    /// Every term button has the name listTranslated, so the buttons are found by filtering the
    /// toolbar's items. Their order is the toolbar order, one button per searched word.
    /// </summary>
    ToolStripDropDownButton[] TermButtons
    {
        get { return Item<ToolStrip>("tsTranslationSearch").Items.OfType<ToolStripDropDownButton>().Where(b => b.Name == "listTranslated").ToArray(); }
    }

    void Search(string text)
    {
        // Setting the text does not start a search; the button click does.
        Item<ToolStripComboBox>("txSource").Text = text;
        Item<ToolStripButton>("btSearch").PerformClick();
    }

    [Fact]
    public void StartsWithTheInstalledSitesThePairsAndTheStyles()
    {
        Started();
        ToolStripDropDownButton sites = Item<ToolStripDropDownButton>("btSearchSite");
        // The empty entries are separators. The first site is checked and named on the button.
        Assert.Equal(new[] { "Google (English)", "Google (Japanese)", "", "Yahoo (English)", "Yahoo (Japanese)", "", "原語のまま検索" },
            sites.DropDownItems.Cast<ToolStripItem>().Select(i => i.Text).ToArray());
        Assert.True(((ToolStripMenuItem)sites.DropDownItems[0]).Checked);
        Assert.Equal("Google (English)", sites.Text);
        ToolStripDropDownButton webPairs = Item<ToolStripDropDownButton>("btLanguagePair");
        Assert.Equal("英語→日本語", webPairs.DropDownItems.Cast<ToolStripMenuItem>().Single(i => i.Checked).Text);
        Assert.Equal(new[] { "一般", "ビジネス", "", "翻訳スタイルの編集(&S)..." },
            Item<ToolStripDropDownButton>("btTranslateStyle").DropDownItems.Cast<ToolStripItem>().Select(i => i.Text).ToArray());
    }

    [Fact]
    public void SettingsAreSavedOnCloseAndRestored()
    {
        Started();
        Item<ToolStripDropDownButton>("btSearchSite").DropDownItems[3].PerformClick();
        Item<ToolStripSplitButton>("btTranslateWeb").DropDownItems[0].PerformClick();
        form.Close();
        Started();
        Assert.Equal("Yahoo (English)", Item<ToolStripDropDownButton>("btSearchSite").Text);
        Assert.True(Item<ToolStripMenuItem>("btTranslatePage").Checked);
    }

    [Fact]
    public void SearchMakesAButtonPerWordAndAnotherTranslationSearchesAgain()
    {
        Started();
        Item<ToolStripComboBox>("txSource").Text = "x";
        Item<ToolStripComboBox>("txSource").Text = "";
        // Typing and then clearing the box leaves the search button disabled, so an empty box
        // cannot be searched.
        Assert.False(Item<ToolStripButton>("btSearch").Enabled);
        Search("翻訳 東京");
        ToolStripDropDownButton[] terms = TermButtons;
        Assert.Equal(new[] { "translation", "Tokyo" }, terms.Select(b => b.Text).ToArray());
        // A term button's menu lists its translations first and the original word last.
        Assert.Equal(new[] { "translation", "interpretation", "翻訳" }, terms[0].DropDownItems.Cast<ToolStripItem>().Select(i => i.Text).ToArray());
        // The searched text goes to the top of the history.
        Assert.Equal("翻訳 東京", Item<ToolStripComboBox>("txSource").Items[0]);

        // The flag is forced to false first, so the later assert shows that choosing another
        // translation sets it.
        typeof(MainForm).GetField("fForceTranslateNavigation", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(form, false);
        terms[0].DropDownItems[1].PerformClick();
        Assert.Equal("interpretation", terms[0].Text);
        Assert.True(ChineseSpeakerTests.Field<bool>(form, "fForceTranslateNavigation"));
    }

    [Fact]
    public void AWordWithoutTranslationIsNotFoundWhileOriginalTermsAreOff()
    {
        Started();
        // This click turns off searching by the original term, so a word with no translation gives
        // no button, shows the not-found label and adds nothing to the history.
        Item<ToolStripMenuItem>("miSearchOriginalTerm").PerformClick();
        Search("未知語");
        Assert.Empty(TermButtons);
        Assert.True(Item<ToolStripStatusLabel>("lblNotFound").Visible);
        Assert.Empty(Item<ToolStripComboBox>("txSource").Items);
    }

    [Fact]
    public void HistoryKeepsTenNewestFirstAndMovesARepeatToTheTop()
    {
        Started();
        // Searching "本 0" to "本 10" adds 11 entries and the cap of 10 drops "本 0". Repeating "本 5"
        // moves it to the top, "本 10" comes second, and the count stays 10.
        for (int i = 0; i < 11; i++) Search("本 " + i);
        Search("本 5");
        ComboBox.ObjectCollection history = Item<ToolStripComboBox>("txSource").Items;
        Assert.Equal(10, history.Count);
        Assert.Equal("本 5", history[0]);
        Assert.Equal("本 10", history[1]);
        Assert.DoesNotContain("本 0", history.Cast<string>());
    }

    [Fact]
    public void AJapaneseSiteSearchesWithoutTranslation()
    {
        Started();
        // Site index 1 searches Japanese text as it is, so no term buttons are made and
        // translation search is off.
        Item<ToolStripDropDownButton>("btSearchSite").DropDownItems[1].PerformClick();
        Search("東京");
        Assert.Empty(TermButtons);
        Assert.False(ChineseSpeakerTests.Field<bool>(form, "fUseTranslationSearch"));
        Assert.Equal("Google (Japanese)", Item<ToolStripDropDownButton>("btSearchSite").Text);
    }

    [Fact]
    public void AFrenchSiteBridgesLookupsThroughEnglish()
    {
        // The larger pairs file adds French, which the site menu then offers.
        UsePairs("suite-pairs-many.txt");
        Started();
        ToolStripDropDownButton sites = Item<ToolStripDropDownButton>("btSearchSite");
        sites.DropDownItems.Cast<ToolStripItem>().First(i => i.Text == "Google (French)").PerformClick();
        // Choosing the French site sets the lookup pair to Japanese to French and the web pair to
        // its reverse.
        Assert.Equal("Japanese to French", ChineseSpeakerTests.Field<string>(form, "fCurrentLanguagePair"));
        Assert.Equal("French to Japanese", ChineseSpeakerTests.Field<string>(form, "fCurrentWebLanguagePair"));
        Search("翻訳 天気");
        // The lookup runs through English; the buttons show the French words and keep the original
        // word last.
        Assert.Equal(new[] { "traduction", "météo" }, TermButtons.Select(b => b.Text).ToArray());
        Assert.Equal(new[] { "traduction", "interprétation", "翻訳" }, TermButtons[0].DropDownItems.Cast<ToolStripItem>().Select(i => i.Text).ToArray());
    }

    [Fact]
    public void FirstStartWithManyPairsTakesThePairAndTheSiteInOneLanguage()
    {
        UsePairs("suite-pairs-many.txt");
        Started();
        // With no saved settings, the first start takes the Japanese-to-English pair and an
        // English site.
        Assert.Equal("Japanese to English", ChineseSpeakerTests.Field<string>(form, "fCurrentLanguagePair"));
        Assert.Equal("Google (English)", Item<ToolStripDropDownButton>("btSearchSite").Text);
        // Started will replace the field, and Dispose frees only the latest form, so this one is
        // freed here.
        form.Dispose();

        // A suite with Japanese alone still starts.
        string japaneseOnly = System.IO.Path.GetTempFileName();
        // The file lists a single pair.
        System.IO.File.WriteAllText(japaneseOnly, "Japanese to Japanese");
        UsePairs(japaneseOnly);
        Started();
        // The form has already read the file during Load, so it can be deleted before the asserts.
        System.IO.File.Delete(japaneseOnly);
        Assert.Equal("Japanese to Japanese", ChineseSpeakerTests.Field<string>(form, "fCurrentLanguagePair"));
    }

    [Fact]
    public void WebPairAndStyleMenusChangeTheWebSide()
    {
        Started();
        // Web pair index 1 is Japanese to English.
        Item<ToolStripDropDownButton>("btLanguagePair").DropDownItems[1].PerformClick();
        Assert.Equal("Japanese to English", ChineseSpeakerTests.Field<string>(form, "fCurrentWebLanguagePair"));
        ToolStripDropDownButton styles = Item<ToolStripDropDownButton>("btTranslateStyle");
        styles.DropDownItems[1].PerformClick();
        Assert.Equal("ビジネス", styles.Text);
        Assert.True(((ToolStripMenuItem)styles.DropDownItems[1]).Checked);
    }

    [Fact]
    public void ASavedStyleThatIsGoneFallsBackAndAnUnavailablePairIsReset()
    {
        // These values are saved before the form starts. A style name that no longer exists falls
        // back to the empty name, and a pair with no engine is reset to Japanese to English.
        Settings["CurrentWebStyleName"] = "Removed";
        Settings["CurrentSearchLanguagePair"] = "Korean to Russian";
        Settings.Save();
        Started();
        Assert.Equal("", ChineseSpeakerTests.Field<string>(form, "fCurrentWebStyleName"));
        Assert.Equal("Japanese to English", ChineseSpeakerTests.Field<string>(form, "fCurrentLanguagePair"));
    }

    [Fact]
    public void StyleManagerItemsReachTheSuite()
    {
        Started();
        // The menu item launches the style manager, and the launch shows up on standard error with
        // the current pair.
        string reports = SuiteReports(() => Item<ToolStripMenuItem>("miStyleManager2").PerformClick());
        Assert.Contains("style manager pair=English to Japanese", reports);
    }

    [Fact]
    public void ACommandFromTheSuiteAndDroppedTextAreSearched()
    {
        Started();
        // Command 0 with a text searches that text at once.
        form.SetCommandParam(0, "本", "English to Japanese", "");
        Assert.Equal("book", TermButtons.Single().Text);
        var data = new DataObject("Text", "猫");
        // The drop handler is called directly with plain text data. Single shows that the new
        // search replaced the earlier term buttons.
        typeof(MainForm).GetMethod("MainForm_DragDrop", BindingFlags.NonPublic | BindingFlags.Instance)
            .Invoke(form, new object[] { form, new DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy) });
        Assert.Equal("cat", TermButtons.Single().Text);
    }

    [Fact]
    public void AChangeOfStyleNamesRefreshesTheWebSide()
    {
        Started();
        // Writing a new style name to the watched key should refresh the style menu without any
        // other action.
        using (RegistryKey key = Registry.CurrentUser.CreateSubKey(EtoJStyles))
        {
            key.SetValue("Science", "科学技術");
        }
        ToolStripDropDownButton styles = Item<ToolStripDropDownButton>("btTranslateStyle");
        DateTime end = DateTime.Now.AddSeconds(5);
        while (styles.DropDownItems[0].Text != "科学技術" && DateTime.Now < end) Application.DoEvents();
        Assert.Equal("科学技術", styles.DropDownItems[0].Text);
    }

    [Fact]
    public void WatcherFiresOnAChangedValueOnly()
    {
        var container = new System.ComponentModel.Container();
        // The watcher takes a full path that starts with the hive name.
        var watcher = new StyleNameWatcher(container) { WatchRegistryKey = @"HKEY_CURRENT_USER\Software\DalleTia_Corp\WatcherTest" };
        int fired = 0;
        watcher.RegistryChanged += delegate { fired++; };
        using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\DalleTia_Corp\WatcherTest"))
        {
            foreach (string name in new[] { "a", "b", "c" }) key.SetValue(name, "1");
            // It is started after the first three values are written, so those values are its
            // baseline.
            watcher.Start(null);
            // The same values written anew in another order: Mono keeps them in another order.
            foreach (string name in new[] { "a", "b", "c" }) key.DeleteValue(name);
            // The same names with the same data must not count as a change.
            foreach (string name in new[] { "c", "a", "b" }) key.SetValue(name, "1");
            // Waits 700 ms while pumping messages, so any event the watcher raises can be
            // delivered.
            Pump(700);
            Assert.Equal(0, fired);
            // Only a changed value fires the event, and it fires once.
            key.SetValue("a", "2");
            Pump(700);
        }
        // The watcher is stopped before its container is disposed.
        watcher.Stop();
        container.Dispose();
        Assert.Equal(1, fired);
    }

    static void Pump(int milliseconds)
    {
        DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
        // Messages are pumped with 10 ms sleeps between rounds, so timers and posted calls run
        // while the time passes.
        while (DateTime.Now < end) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
    }

    [Fact]
    public void MakeUIStringShortensToTheWidth()
    {
        var font = new System.Drawing.Font("Arial", 9f);
        // Text that fits the width is returned unchanged.
        Assert.Equal("短い", StrUtil.MakeUIString(null, "短い", font, 100));
        // 40 'W' characters are wider than 100 pixels at 9 pt Arial, so the text is cut and ends
        // with "..." within the width.
        string shortened = StrUtil.MakeUIString(null, new string('W', 40), font, 100);
        Assert.EndsWith("...", shortened);
        Assert.True(TextRenderer.MeasureText(shortened, font).Width <= 100);
    }

    [Fact]
    public void AboutDialogShowsTheAssemblysVersion()
    {
        Started();
        // The timer is armed before the click, because the click blocks until the modal About
        // window closes.
        CloseModalWhenShown("バージョン情報");
        Item<ToolStripMenuItem>("miAbout").PerformClick();
        Assert.Contains("SearchTranslator 1.0.0.0", modalText);
    }

    string modalText;

    /// <summary>Reads and closes the modal window with that title once it is shown.</summary>
    void CloseModalWhenShown(string title)
    {
        // Polls every 200 ms. The timer ticks on the UI thread, so it also runs inside the modal
        // window's message loop.
        var timer = new Timer { Interval = 200 };
        timer.Tick += delegate
        {
            // The main form is skipped in case its title matches.
            Form shown = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Text == title && f != form);
            if (shown == null) return;
            // Keeps the text of every top-level control in the window, one per line, for the test
            // to check.
            modalText = string.Join("\n", shown.Controls.Cast<Control>().Select(c => c.Text));
            timer.Stop();
            shown.Close();
        };
        timer.Start();
    }

    [Fact]
    public void SendingAPageToInternetExplorerWithoutAPageSaysSo()
    {
        Started();
        CloseModalWhenShown("サーチ翻訳");
        // The button is enabled by hand because no page is loaded. The click should then show a
        // message, and modalText being set shows that it did.
        Item<ToolStripButton>("btSendBrowser").Enabled = true;
        Item<ToolStripButton>("btSendBrowser").PerformClick();
        Assert.NotNull(modalText);
    }

    Control Guide(string name)
    {
        // Single throws unless exactly one guide window is open.
        Form guide = Application.OpenForms.Cast<Form>().Single(f => f.Text == "かんたんガイド");
        return guide.Controls[name];
    }

    [Fact]
    public void GuideSceneWaitingForClickMovesOnAtTheClickOnly()
    {
        Started();
        Item<ToolStripButton>("btGuide").PerformClick();
        var scenarios = (ListBox)Guide("lbScenarios");
        // The guide lists five scenarios. Choosing index 1 shows its first step.
        Assert.Equal(5, scenarios.Items.Count);
        scenarios.SelectedIndex = 1;
        Assert.Equal("1. 検索する語句の入力", Guide("lblTitle").Text);
        ((Button)Guide("btNext")).PerformClick();
        Assert.Equal("2. 検索の実行", Guide("lblTitle").Text);
        // Step 2 waits for a real search, so Next is disabled.
        Assert.False(Guide("btNext").Enabled);
        Search("本");
        // DoEvents lets the guide's posted update run before its title is read.
        Application.DoEvents();
        Assert.Equal("3. 検索されましたか？", Guide("lblTitle").Text);
        Assert.False(Guide("btNext").Enabled);
        ((Button)Guide("btClose")).PerformClick();
        // Closing the guide removes its window from the open forms.
        Assert.DoesNotContain(Application.OpenForms.Cast<Form>(), f => f.Text == "かんたんガイド");
    }

    [Fact]
    public void GuideMovesOnWhenAskedWhileTheTermButtonsDoNotExistYet()
    {
        Started();
        Item<ToolStripButton>("btGuide").PerformClick();
        ((ListBox)Guide("lbScenarios")).SelectedIndex = 2;
        ((Button)Guide("btNext")).PerformClick();
        // Step 2 here concerns choosing another translation. No term buttons exist yet, so Next
        // stays enabled and the user can move on.
        Assert.Equal("2. 別訳語の選択", Guide("lblTitle").Text);
        Assert.True(Guide("btNext").Enabled);
        ((Button)Guide("btNext")).PerformClick();
        Assert.Equal("3. 検索されましたか？", Guide("lblTitle").Text);
        ((Button)Guide("btClose")).PerformClick();
    }

    [Fact]
    public void GuideMovesOnWhenAnyTermButtonTakesAnotherTranslation()
    {
        Started();
        // Searching first makes two term buttons, so step 2 waits for a choice and Next is
        // disabled.
        Search("翻訳 本");
        Item<ToolStripButton>("btGuide").PerformClick();
        ((ListBox)Guide("lbScenarios")).SelectedIndex = 2;
        ((Button)Guide("btNext")).PerformClick();
        Assert.False(Guide("btNext").Enabled);
        // Choosing another translation on any button, here the second, moves the guide on.
        TermButtons[1].DropDownItems[1].PerformClick();
        Application.DoEvents();
        Assert.Equal("3. 検索されましたか？", Guide("lblTitle").Text);
        ((Button)Guide("btClose")).PerformClick();
    }

    [Fact]
    public void GuideStopsAtTheStyleStepWhenAPairChangeChangesTheStyleLabel()
    {
        using (RegistryKey key = Registry.CurrentUser.CreateSubKey(EtoJStyles))
        {
            // A saved name for the Standard style makes the style label differ between the two web
            // pairs.
            key.SetValue("Standard", "一般");
        }
        Started();
        ToolStripDropDownButton pairs = Item<ToolStripDropDownButton>("btLanguagePair");
        // The test switches the web pair to index 1 and chooses its second style. Switching back
        // after the guide has started changes the style label, and the guide is expected to stop
        // at its style step.
        pairs.DropDownItems[1].PerformClick();
        Item<ToolStripDropDownButton>("btTranslateStyle").DropDownItems[1].PerformClick();
        Item<ToolStripButton>("btGuide").PerformClick();
        ((ListBox)Guide("lbScenarios")).SelectedIndex = 3;
        ((Button)Guide("btNext")).PerformClick();
        pairs.DropDownItems[0].PerformClick();
        Application.DoEvents();
        Assert.Equal("3. 翻訳スタイルを変更する場合", Guide("lblTitle").Text);
        ((Button)Guide("btClose")).PerformClick();
    }
}
