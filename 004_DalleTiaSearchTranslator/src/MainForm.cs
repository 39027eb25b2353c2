/*
 * Main window of a search-and-translate tool that hosts a web browser under two toolbars, one for
 * searching and one for translating the shown page. A search either sends the typed text to the
 * selected site's query URL, or, in translation-search mode, splits the text into words and looks
 * each one up through fXlateHelper. In that mode each word becomes a drop-down button, and the
 * buttons' current texts form a quoted query. Browser events drive whole-page translation through
 * fWebTranslatorHelper, with fForceTranslateNavigation and fTranslatingUrl keeping one translation
 * at a time and a translated page from being translated again. The search side (SetPair/SetStyle)
 * and the web side (SetPair2/SetStyle2) each keep their own language pair and style. Settings are
 * read in MainForm_Load before any menu is built and written back in MainForm_FormClosing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using System.Text;
using System.Text.RegularExpressions;
using LVXHELPERLib;
using DalleTia.Controls;
using DalleTia.StringUtils;
using DalleTia.TSLanguagePairMenu;
using DalleTia.AboutDialog;

namespace DalleTia.SearchTranslator
{
/// <summary>
/// メインフォーム
/// </summary>
public partial class MainForm : Form, DalleTia.Interfaces.IKoryaAppletInterface
{
    #region Public メソッド

    /// <summary>
    /// Runs a command handed in through the applet interface. Nothing happens unless
    /// strLanguagePair is non-empty. strStyleName is applied to the web-translation side through
    /// SetStyle2, and the command text is searched only if it fits the length limit and the search
    /// toolbar is enabled.
    /// </summary>
    public void SetCommandParam(int lCommand, string strCommand, string strLanguagePair, string strStyleName)
    {
        // 既に最前面コマンドが実行されたか?
        bool lastTopMost = this.TopMost;
        // Setting TopMost to true and then restoring the saved value brings the window to the
        // front without leaving it topmost; a window that is already topmost is left unchanged.
        if (!this.TopMost)
        {
            this.TopMost = true;
        }
        this.TopMost = lastTopMost;

        if (!String.IsNullOrEmpty(strLanguagePair))
        {
            SetStyle2(strStyleName, false);
            // Text of 1 to kMaxCommandStringLen (100) characters is searched, and longer text is
            // dropped. The toolbar is disabled while a page loads (webBrowser_Navigating), so a
            // command that arrives during loading is dropped too.
            if (strCommand.Length > 0 && strCommand.Length <= kMaxCommandStringLen && tsTranslationSearch.Enabled)
            {
                txSource.Text = strCommand;
                GoSearch();
            }
        }
    }

    #endregion

    #region Private 変数

    /// <summary>
    /// Pixel width passed to StrUtil.MakeUIString when fitting a style label into either style
    /// button; the designer gives btRevTranslateStyle the same width of 100.
    /// </summary>
    private const int kStyleNameWidth = 100;
    /// <summary>
    /// Upper bound on the length of command text accepted by SetCommandParam.
    /// </summary>
    private const int kMaxCommandStringLen = 100;

    /// <summary>
    /// Translation helper shared by both menu controllers, the style code and word lookup.
    /// SetEnginePairAndPrefs changes the helper's current engine, so each user sets its pair and
    /// style right before relying on it, and the last caller wins.
    /// </summary>
    private LVXHELPERLib.XlateHelperClass fXlateHelper;
    private WebTranslatorHelper fWebTranslatorHelper;

    /// <summary>
    /// Fills btRevLanguagePair (search side) in SetupPairMenu; its CurrentLanguagePair drives the
    /// check marks in that menu.
    /// </summary>
    private TSLanguagePairMenu.TSLanguagePairMenuClass fLanguagePairMenu;  // 英和和英メニュー制御
    /// <summary>
    /// Fills btLanguagePair (web-translation side); it is kept in step with fCurrentWebLanguagePair
    /// by SetPair2.
    /// </summary>
    private TSLanguagePairMenu.TSLanguagePairMenuClass fLanguagePairWebMenu;  // ウェブ翻訳メニュー制御

    /// <summary>
    /// Language filter handed to SearchSites.LoadSites when the site list is built.
    /// </summary>
    private FILTERLANGUAGESLib.FilterLanguagePairClass m_filterLPairClass;

    // サーチ翻訳
    private bool fUseTranslationSearch = false;
    /// <summary>
    /// When true, a word with no dictionary hit still gets a button that holds the word itself (see
    /// AddTranslateTerm); when false, such words are left out of the query.
    /// </summary>
    private bool fSearchOriginalTerm = true;
    /// <summary>
    /// Index into fSearchSites, kept equal to bindingSourceSites.Position. LoadSettings resets
    /// values past the end to 0, and SetupSearchSites also resets negative values.
    /// </summary>
    private int fCurrentSearchSite = 1;
    /// <summary>
    /// Pair strings have the form "&lt;source&gt; to &lt;target&gt;"; the search side always has
    /// Japanese as its source when set from a site (SetTranslationDirection).
    /// </summary>
    private string fCurrentLanguagePair = "Japanese to English";
    /// <summary>
    /// Internal style name for the search pair. SetPair replaces a name the pair does not offer
    /// with an empty string.
    /// </summary>
    private string fCurrentStyleName = "";

    // Web翻訳
    private bool fAutoTranslateWeb = true;
    /// <summary>
    /// Set when the next completed document should be translated automatically;
    /// webBrowser_DocumentCompleted clears it once translation has started.
    /// </summary>
    private bool fForceTranslateNavigation = false;     //!< Web翻訳送り御依頼
    /// <summary>
    /// Set by the back and forward buttons so webBrowser_Navigating does not recompute the
    /// auto-translate decision for a history move; cleared on every completed document.
    /// </summary>
    private bool fBackAndPrevNavigation = false;        //!< 進む戻るでナビされた
    private string fCurrentWebLanguagePair = "English to Japanese";
    private string fCurrentWebStyleName = "";
    /// <summary>
    /// Initial value only; LoadSettings maps any stored number other than Page or HeaderOnly to
    /// InterlinearPage.
    /// </summary>
    private WebTranslationType fCurrentWebTranslationType = WebTranslationType.InterlinearPage;
    /// <summary>
    /// Host plus path and query of the page whose translation is running. While it is non-empty,
    /// TranslateWebPage and automatic translation do nothing, and DocumentCompleted clears it when
    /// a completed URL contains it.
    /// </summary>
    private string	fTranslatingUrl = "";	//!< 翻訳中の URI

    /// <summary>
    /// Pairs backed by a real engine. LookupWords pivots through English for a search pair that is
    /// not in this list.
    /// </summary>
    private ArrayList fRealEngines;

    /// <summary>
    /// m_styles and m_uiStyles are parallel arrays for the search pair: internal style names and
    /// their display labels at the same index. GetUIStyle relies on this alignment.
    /// </summary>
    private Array m_styles;
    private Array m_uiStyles;
    /// <summary>
    /// Same parallel pair of arrays for the web-translation pair, filled by SetPair2.
    /// </summary>
    private Array m_styles2;
    private Array m_uiStyles2;

    /// <summary>
    /// The "search without translation" item, created once in SetPair and kept at index 0 of
    /// btRevLanguagePair, followed by a separator; SetUseTranslationSeach depends on that position.
    /// </summary>
    private ToolStripMenuItem fMenuNoTranslation;
    /// <summary>
    /// One button per word of the last translation search, in word order; their Text values make up
    /// the query built in listTranslated_TextChanged.
    /// </summary>
    private List<ToolStripDropDownButton> fTermButtons = new List<ToolStripDropDownButton>();

    /// <summary>
    /// Ordered site list, also used as the data source of bindingSourceSites; menu item Tags hold
    /// indexes into it.
    /// </summary>
    private SearchSites fSearchSites;

    // KeyboardHookで処理しているのでフラグいるよね
    private bool fEnterKey = false;

    /// <summary>
    /// Attached to webBrowser so its ProcessUrlAction event can answer URL-action queries for that
    /// browser.
    /// </summary>
    private InternetSecurityManagerHelper internetSecurityManagerHelper;

    #endregion

    #region コンストラクタ

    /// <summary>
    /// Order matters here. Controls must exist before anything touches them, sites must be loaded
    /// before MainForm_Load reads their count, and menu Tags must be set before LoadSettings calls
    /// SetupTranslateWebDropDownItem.
    /// </summary>
    public MainForm()
    {
        InitializeComponent();
        this.Icon = Properties.Resources.ApplicationIcon;

        fXlateHelper = new LVXHELPERLib.XlateHelperClass();
        fWebTranslatorHelper = new WebTranslatorHelper();
        fLanguagePairMenu = new TSLanguagePairMenu.TSLanguagePairMenuClass(fXlateHelper);
        fLanguagePairWebMenu = new TSLanguagePairMenu.TSLanguagePairMenuClass(fXlateHelper);

        m_filterLPairClass = new FILTERLANGUAGESLib.FilterLanguagePairClass();

        // The helper returns a COM array of pair strings; wrapping it in an ArrayList lets
        // LookupWords use Contains.
        fRealEngines = new ArrayList((Array)fXlateHelper.GetAllLanguagePairs(ALLOWCROSSENGINE.SHOW_ONLY_TRUE_EIJI));

        fSearchSites = new SearchSites();
        fSearchSites.LoadSites(m_filterLPairClass);
        // SetupTranslateWebDropDownItem casts each translation-type menu item's Tag to
        // WebTranslationType, so these Tags have to be set first.
        SetupTranslationPageType();

        // ActiveXコントロールのクラッシュ対策
        internetSecurityManagerHelper = new InternetSecurityManagerHelper();
        internetSecurityManagerHelper.Attach(webBrowser);
        // Every URL action the browser asks about passes through the handler below.
        internetSecurityManagerHelper.ProcessUrlAction += new ProcessUrlActionEventHandler(internetSecurityManagerHelper_ProcessUrlAction);
    }

    /// <summary>
    /// Action codes in the inclusive range 0x1400 to 0x15FF are answered with a disallow policy and
    /// S_OK. Every other code returns INET_E_DEFAULT_ACTION, which leaves the decision to the
    /// browser's own settings.
    /// </summary>
    private int internetSecurityManagerHelper_ProcessUrlAction(string pwszUrl, int dwAction, out byte pPolicy, int cbPolicy, byte pContext, int cbContext, int dwFlags, int dwReserved)
    {
        // The out parameter must be assigned on every path; 0 is what the default-action path
        // leaves in it.
        pPolicy = 0;
        if (0x1400 <= dwAction && dwAction <= 0x15FF)
        {
            pPolicy = 0x3;    // URLPOLICY_DISALLOW
            return 0; // S_OK
        }
        return InternetSecurityManagerHelper.INET_E_DEFAULT_ACTION;  //  0x800C0011
    }

    #endregion

    #region 設定の保存と復元

    // 保存する設定項目
    // 位置とサイズ
    // 検索サイト
    // 検索言語ペア
    // 検索スタイル名
    // Web自動翻訳
    // Web言語ペア
    // Webスタイル名
    // Web翻訳形式
    // サーチ翻訳
    // オリジナル検索

    private void LoadSettings()
    {
        // Discards any unsaved in-memory values and re-reads the stored ones, so values changed
        // earlier in the session and not saved are not reused.
        Properties.Settings.Default.Reload();

        // The stored position may lie off every current screen; MainForm_Load calls
        // AdjustFormPosition right after this method to pull it back.
        this.Location = Properties.Settings.Default.MainFormLocation;
        this.Size = Properties.Settings.Default.MainFormSize;

        fUseTranslationSearch = Properties.Settings.Default.UseTranslationSearch;
        fSearchOriginalTerm = Properties.Settings.Default.SearchOriginalTerm;
        fAutoTranslateWeb = Properties.Settings.Default.AutoWebTranslationToJapanese;

        fCurrentSearchSite = Properties.Settings.Default.CurrentSearchSite;
        // A stored index past the end of the list (for example 5 when only 4 sites exist) falls
        // back to the first site.
        if (fCurrentSearchSite >= fSearchSites.Count)
        {
            fCurrentSearchSite = 0;
        }

        fCurrentLanguagePair = Properties.Settings.Default.CurrentSearchLanguagePair;
        fCurrentWebLanguagePair = Properties.Settings.Default.CurrentWebLanguagePair;
        // The fallback runs when either stored pair is empty or the helper reports that pair's
        // engine unavailable (IsEngineAvailable returns 0). Both pairs are then replaced together.
        if (string.IsNullOrEmpty(fCurrentLanguagePair) || string.IsNullOrEmpty(fCurrentWebLanguagePair) ||
                (fXlateHelper.IsEngineAvailable(fCurrentLanguagePair) == 0) || (fXlateHelper.IsEngineAvailable(fCurrentWebLanguagePair) == 0))
        {
            // 言語ペアが設定されていなければ最初に検索サイトに登録されている言語を使う
            var lPairClass = new FILTERLANGUAGESLib.FilterLanguagePairClass();
            // Picks the first filtering language that is not Japanese. Example: {"Japanese",
            // "English", "French"} starts at "Japanese", steps to index 1 and stops at "English",
            // giving "Japanese to English" and "English to Japanese". If every entry is Japanese,
            // lang stays "Japanese". If the result is null, the loaded pairs are kept.
            Array filters = lPairClass.GetFilteringLanguages() as Array;
            if (filters != null)
            {
                string lang = filters.GetValue(0) as string;
                int j = 1;
                while (lang == "Japanese" && filters.Length > j)
                {
                    lang = filters.GetValue(j) as string;
                    ++j;
                }

                fCurrentLanguagePair = "Japanese to " + lang;
                fCurrentWebLanguagePair = lang + " to Japanese";
                // Moves the search site to the first site whose language is not Japanese; if there
                // is none, the loaded index stays.
                int idx = 0;
                foreach (SearchSite site in fSearchSites)
                {
                    if (site.Lang != "Japanese")
                    {
                        fCurrentSearchSite = idx;
                        break;
                    }
                    ++idx;
                }
            }
        }

        fCurrentStyleName = Properties.Settings.Default.CurrentSearchStyleName;
        fCurrentWebStyleName = Properties.Settings.Default.CurrentWebStyleName;
        // Only Page and HeaderOnly are matched explicitly, so any other stored number yields
        // InterlinearPage.
        fCurrentWebTranslationType = ((Properties.Settings.Default.CurrentWebTranslationType == (int)WebTranslationType.Page) ?
                WebTranslationType.Page :
                ((Properties.Settings.Default.CurrentWebTranslationType == (int)WebTranslationType.HeaderOnly) ?
                    WebTranslationType.HeaderOnly : WebTranslationType.InterlinearPage));
        miSearchOriginalTerm.Checked = fSearchOriginalTerm;
        miAutoTranslateWeb.Checked = fAutoTranslateWeb;
        // The search-side style button is usable only in translation-search mode;
        // SetUseTranslationSeach keeps it that way afterwards.
        btRevTranslateStyle.Enabled = fUseTranslationSearch;

        // Checks the menu item for the loaded type and copies its image and text onto the split
        // button.
        SetupTranslateWebDropDownItem(btTranslateWeb, fCurrentWebTranslationType);
    }

    private void SaveSettings()
    {
        Properties.Settings.Default.UseTranslationSearch = fUseTranslationSearch;
        Properties.Settings.Default.SearchOriginalTerm = fSearchOriginalTerm;
        Properties.Settings.Default.AutoWebTranslationToJapanese = fAutoTranslateWeb;

        Properties.Settings.Default.CurrentSearchSite = fCurrentSearchSite;

        Properties.Settings.Default.CurrentSearchLanguagePair = fCurrentLanguagePair;
        Properties.Settings.Default.CurrentSearchStyleName = fCurrentStyleName;
        Properties.Settings.Default.CurrentWebLanguagePair = fCurrentWebLanguagePair;
        Properties.Settings.Default.CurrentWebStyleName = fCurrentWebStyleName;
        // The reverse mapping: Page and InterlinearPage are stored as themselves, and anything
        // else is stored as HeaderOnly.
        Properties.Settings.Default.CurrentWebTranslationType = ((fCurrentWebTranslationType == WebTranslationType.Page) ?
                (int)WebTranslationType.Page :
                ((fCurrentWebTranslationType == WebTranslationType.InterlinearPage) ?
                    (int)WebTranslationType.InterlinearPage : (int)WebTranslationType.HeaderOnly));

        // 位置やサイズについては最小限の判定
        if (this.WindowState == FormWindowState.Normal)
        {
            // In the normal window state the live bounds are the ones to keep.
            Properties.Settings.Default.MainFormLocation = this.Location;
            Properties.Settings.Default.MainFormSize = this.Size;
        }
        else
        {
            // When the window is maximized or minimized, RestoreBounds holds its normal-state
            // bounds, so the next start opens at normal size rather than full screen.
            Properties.Settings.Default.MainFormLocation = this.RestoreBounds.Location;
            Properties.Settings.Default.MainFormSize = this.RestoreBounds.Size;
        }
        // Nothing is persisted until this call.
        Properties.Settings.Default.Save();
    }

    #endregion

    #region (*) メインフォームイベント

    /// <summary>
    /// メインフォームのフォームロードイベントハンドラ
    /// </summary>
    private void MainForm_Load(object sender, EventArgs e)
    {
        // Must come first, because SetupSearchSites and the menu setup below read
        // fCurrentSearchSite, the pairs and the styles that this loads.
        LoadSettings();

        // Moves the restored bounds into a screen's working area.
        AdjustFormPosition(this);

        // ドロップダウンメニューの作成
        SetupSearchSites(btSearchSite);

        // Maps the logical site index to its position among the drop-down items, which differ once
        // group separators are inserted. Example: sites A and B in one group and C in another give
        // items A, B, separator, C. For fCurrentSearchSite 2, idx reaches 2 at C while mapIdx is
        // 3, so mapCurIdx is 3.
        int idx = 0;
        int mapIdx = 0;
        int mapCurIdx = 0;
        foreach(ToolStripItem ddi in btSearchSite.DropDownItems)
        {
            // サーチサイトの登録でインデックスが分かる前提
            if ((ddi is ToolStripMenuItem) && (!ddi.Equals(miSearchOriginalTerm)))
            {
                (ddi as ToolStripMenuItem).Checked = false;
                if (idx == fCurrentSearchSite)
                {
                    mapCurIdx = mapIdx;
                }
                ++idx;
            }
            ++mapIdx;
        }
        // 登録されているメニューを選択済みにする
        (btSearchSite.DropDownItems[mapCurIdx] as ToolStripMenuItem).Checked = true;
        // Each site item's Tag is its index in fSearchSites, set in SetupSearchSites.
        bindingSourceSites.Position = (int)btSearchSite.DropDownItems[mapCurIdx].Tag;

        // Position is then set from fCurrentSearchSite directly; the site image is refreshed for
        // that site either way.
        bindingSourceSites.Position = fCurrentSearchSite;
        SetSearchSiteImage(fSearchSites[fCurrentSearchSite]);

        // ツールバーサイズ調整
        ResizeMainToolbar();

        // Must run before SetPair: SetPair inserts the "no translation" item only when
        // btRevLanguagePair already has items, and SetupPairMenu provides them.
        SetupPairMenu();
        // 検索側
        SetPair(fCurrentLanguagePair, true);
        // forceUpdate true rebuilds the menus and sets the engine even though the fields already
        // hold these values.
        SetStyle(fCurrentStyleName, true);
        // Web側
        SetPair2(fCurrentWebLanguagePair, true);
        // Because SetStyle2 runs after SetStyle, the helper's engine is left on the web pair when
        // loading finishes.
        SetStyle2(fCurrentWebStyleName, true);

        // サーチ翻訳の可否チェック
        SetUseTranslationSeach(fUseTranslationSearch, fCurrentLanguagePair, true);

        // Subscribed only after the menus exist; MainForm_FormClosing removes the handler and
        // stops the watcher.
        styleNameWatcher.RegistryChanged += new EventHandler(styleNameWatcher_RegistryChanged);
        styleNameWatcher.Start(this);
    }

    /// <summary>
    /// Moves the form, without resizing it, into the working area of the screen nearest to its
    /// bounds. Right and bottom are fixed before top and left, so a form taller or wider than the
    /// working area ends up aligned to the top or left edge. Example: working area bottom 1040,
    /// form Y 900 and height 400 give bottom 1300, so Y becomes 900 minus 260, which is 640.
    /// </summary>
    public void AdjustFormPosition(Form f)
    {
        // フォーム配置調整
        Rectangle fBounds = f.Bounds;

        // Screen.FromRectangle picks the screen with the largest overlap, or the nearest one when
        // there is no overlap.
        Screen screen = Screen.FromRectangle(fBounds);
        // どこかの画面にマッチ
        if (screen != null)
        {
            if (fBounds.Bottom > screen.WorkingArea.Bottom)
            {
                fBounds.Y -= fBounds.Bottom - screen.WorkingArea.Bottom;
            }
            if (fBounds.Right > screen.WorkingArea.Right)
            {
                fBounds.X -= fBounds.Right - screen.WorkingArea.Right;
            }
            if (fBounds.Top < screen.WorkingArea.Top)
            {
                fBounds.Y += screen.WorkingArea.Top - fBounds.Top;
            }
            if (fBounds.Left < screen.WorkingArea.Left)
            {
                fBounds.X += screen.WorkingArea.Left - fBounds.Left;
            }
        }
        // Assigning the bounds back applies the adjusted copy; Rectangle is a value type, so the
        // edits above did not touch the form.
        f.Bounds = fBounds;
    }

    /// <summary>
    /// メインフォームのフォル閉じるイベントハンドラ
    /// </summary>
    private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
    {
        // Removing the handler before Stop keeps a late registry change from reaching a closing
        // form.
        styleNameWatcher.RegistryChanged -= new EventHandler(styleNameWatcher_RegistryChanged);
        styleNameWatcher.Stop();

        // The web translator helper is released before the settings are written.
        fWebTranslatorHelper.Dispose();
        SaveSettings();
    }

    /// <summary>
    /// ツールバーの高さ調整
    /// </summary>
    private void ResizeMainToolbar()
    {
        // Finds the tallest item, then gives every item except btSearch that height with AutoSize
        // turned off so the height holds. btSearch keeps its own size.
        int maxHeight = 0;
        foreach (ToolStripItem c in tsTranslationSearch.Items)
        {
            if (c.Height > maxHeight) maxHeight = c.Height;
        }

        foreach (ToolStripItem c in tsTranslationSearch.Items)
        {
            if (!c.Equals(btSearch))
            {
                c.AutoSize = false;
                c.Height = maxHeight;
            }
        }
    }

    #endregion

    #region サーチサイト

    /// <summary>
    /// Adds one menu item per site above the designer's separator and "original term" items,
    /// inserting a separator whenever the group changes. Example: groups W, W, D give A, B,
    /// separator, C. Each Tag is the site index. Nothing is built when the list is empty.
    /// </summary>
    private void SetupSearchSites(ToolStripDropDownButton button)
    {
        if (fSearchSites.Count > 0)
        {
            if (fCurrentSearchSite < 0 || fCurrentSearchSite >= fSearchSites.Count)
            {
                fCurrentSearchSite = 0;
            }
            string group = fSearchSites[0].Group;
            int pos = 0;
            for (int i = 0; i < fSearchSites.Count; i++)
            {
                // group starts as the first site's group, so no separator is placed before the
                // first site, only between groups.
                if (button.DropDownItems.Count > 0 && group != fSearchSites[i].Group)
                {
                    group = fSearchSites[i].Group;
                    button.DropDownItems.Insert(pos++, new ToolStripSeparator());
                }
                ToolStripItem tsi = new ToolStripMenuItem(fSearchSites[i].Name);
                button.DropDownItems.Insert(pos++, tsi);
                tsi.Tag = i;
            }

            // Position is set before the CurrentChanged handler is attached, so this first
            // assignment starts no search.
            bindingSourceSites.DataSource = fSearchSites;
            bindingSourceSites.Position = fCurrentSearchSite;
            bindingSourceSites.CurrentChanged += new EventHandler(bindingSourceSites_CurrentChanged);
            SetSearchSiteImage(fSearchSites[fCurrentSearchSite]);
        }
    }

    /// <summary>
    /// Clicking the "original term" item is left to its own CheckOnClick handling. For a site item,
    /// the check moves to the clicked item and the binding source moves to the site in its Tag.
    /// That raises CurrentChanged, and a new search, only when the index actually changes.
    /// </summary>
    private void btSearchSite_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
    {
        if (!e.ClickedItem.Equals(miSearchOriginalTerm))
        {
            ToolStripDropDownButton ddbutton = (sender as ToolStripDropDownButton);
            int idx = ddbutton.DropDownItems.IndexOf(e.ClickedItem);
            foreach (ToolStripItem ddi in ddbutton.DropDownItems)
            {
                if ((ddi is ToolStripMenuItem) && (!ddi.Equals(miSearchOriginalTerm)))
                {
                    (ddi as ToolStripMenuItem).Checked = false;
                }
            }
            (ddbutton.DropDownItems[idx] as ToolStripMenuItem).Checked = true;
            bindingSourceSites.Position = (int)ddbutton.DropDownItems[idx].Tag;
        }
    }

    /// <summary>
    /// Runs whenever the selected site changes: it records the index, updates the icons and
    /// translation direction, and repeats the current search on the new site.
    /// </summary>
    void bindingSourceSites_CurrentChanged(object sender, EventArgs e)
    {
        fCurrentSearchSite = bindingSourceSites.Position;
        SetSearchSite(bindingSourceSites.Current as SearchSite);
        GoSiteChangedSearch();
    }

    /// <summary>
    /// 設定のサーチサイトをトリガーとして設定処理を行う
    /// </summary>
    /// <param name="site"></param>
    private void SetSearchSite(SearchSite site)
    {
        if (site != null)
        {
            SetSearchSiteImage(site);
            SetTranslationDirection(site);
        }
    }

    private void SetSearchSiteImage(SearchSite site)
    {
        if (site != null)
        {
            // Resource keys are built from the site's data. Group "Web" with language "English"
            // gives "Web_English", and the search button uses "Search_English". A missing resource
            // yields a null image.
            btSearchSite.Image = DalleTia.SearchTranslator.Properties.Resources.ResourceManager.GetObject(site.Group + "_" + site.Lang) as Image;
            btSearchSite.Text = site.Name;
            btSearchSite.ToolTipText = site.Name;

            btSearch.Image = DalleTia.SearchTranslator.Properties.Resources.ResourceManager.GetObject("Search_" + site.Lang) as Image;
        }
    }

    private void SetTranslationDirection(SearchSite site)
    {
        if (site != null)
        {
            // A Japanese site turns translation search off and keeps the current pair. Any other
            // language L sets the search pair to "Japanese to L" and the web pair to "L to
            // Japanese", so results from that site can be translated back. Example: "French" gives
            // "Japanese to French" and "French to Japanese".
            if (site.Lang == "Japanese")
            {
                SetUseTranslationSeach(false, fCurrentLanguagePair, false);
            }
            else
            {
                SetUseTranslationSeach(true, "Japanese to " + site.Lang, false);
                SetPair2(site.Lang + " to Japanese", false);
            }
        }
    }

    private void SetAutoTranslationToJapaneseEnvironment()
    {
        // サーチサイトが日本語以外の場合、Web翻訳の設定を日本語向けにします

        SearchSite site = bindingSourceSites.Current as SearchSite;
        if (site.Lang != "Japanese")
        {
            SetPair2(site.Lang + " to Japanese", false);
        }
    }

    private void GoSiteChangedSearch()
    {
        // In translation-search mode the words are looked up again, and TranslateTerms navigates
        // by itself; an empty box does nothing. Otherwise the raw text is sent, and GoNavigate
        // ignores empty text. Unlike GoSearch, this path neither disables the toolbars nor adds
        // history.
        if (fUseTranslationSearch)
        {
            if (txSource.Text.Length > 0)
            {
                TranslateTerms(txSource.Text);
            }
        }
        else
        {
            GoNavigate(txSource.Text);
        }
    }

    private void miSearchOriginalTerm_CheckedChanged(object sender, EventArgs e)
    {
        fSearchOriginalTerm = miSearchOriginalTerm.Checked;
    }
    #endregion

    #region 言語ペア、翻訳スタイル

    private void SetupPairMenu()
    {
        // The search menu goes to btRevLanguagePair and the web menu to btLanguagePair, each with
        // its own click handler so the two pairs stay independent.
        fLanguagePairMenu.SetupPairMenu(btRevLanguagePair, new EventHandler(toolButtonLanguagePairMenu_Click), false, fCurrentLanguagePair);
        fLanguagePairWebMenu.SetupPairMenu(btLanguagePair, new EventHandler(toolButtonLanguagePairMenu_Click2), false, fCurrentWebLanguagePair);
    }

    private void toolButtonLanguagePairMenu_Click(object sender, EventArgs e)
    {
        // The "no translation" item turns translation search off but keeps the current pair, so
        // choosing a pair later restores it. Any other item turns translation search on with the
        // clicked pair.
        if (sender.Equals(fMenuNoTranslation))
        {
            SetUseTranslationSeach(false, fCurrentLanguagePair, false);
        }
        else
        {
            SetUseTranslationSeach(true, fLanguagePairMenu.GetClickedLanguagePair(sender), false);
        }
    }

    private void toolButtonLanguagePairMenu_Click2(object sender, EventArgs e)
    {
        string newPair = fLanguagePairWebMenu.GetClickedLanguagePair(sender);
        SetPair2(newPair, false);
    }

    /// <summary>
    /// When the pair changes or forceUpdate is set, this reloads the pair's style names and labels,
    /// drops a style the pair does not offer, rebuilds the style menu and applies the style.
    /// Afterwards the "no translation" item is put at the top of the pair menu whether or not the
    /// pair changed. It returns true on every path.
    /// </summary>
    private bool SetPair(string pair, bool forceUpdate)
    {
        // pair is in the form English to Japanese
        if (fCurrentLanguagePair != pair || forceUpdate)
        {
            fCurrentLanguagePair = pair;
            fLanguagePairMenu.CurrentLanguagePair = fCurrentLanguagePair;

            // スタイルの取得
            object objstyles = fXlateHelper.GetPrefsNames(fCurrentLanguagePair);
            m_styles = objstyles as Array;

            // スタイルチェック
            ArrayList tmp = new ArrayList(m_styles.Length);
            tmp.AddRange(m_styles);
            // A style name absent from the new pair's list (for example one kept from another
            // pair) becomes the empty string before SetStyle applies it.
            if (!tmp.Contains(fCurrentStyleName))
            {
                fCurrentStyleName = "";
            }
            // Labels come back in the same order as the names passed in, which is what keeps
            // m_styles and m_uiStyles index-aligned.
            object objUIstyles = fXlateHelper.GetUIPrefsNames2(fCurrentLanguagePair, objstyles);
            m_uiStyles = objUIstyles as Array;

            SetupStyleMenu(fCurrentLanguagePair);

            SetStyle(fCurrentStyleName, forceUpdate);
        }

        // Created once and reused, so the Equals checks here and in SetUseTranslationSeach compare
        // against the same instance.
        if (fMenuNoTranslation == null)
        {
            fMenuNoTranslation = new ToolStripMenuItem(miNoTranslation.Text, miNoTranslation.Image, new EventHandler(toolButtonLanguagePairMenu_Click));
        }
        // Inserted only if the menu has items and the item is not already first, so repeated calls
        // never add it twice. SetUseTranslationSeach removes it with its separator and then calls
        // this method with forceUpdate, which puts both back.
        if (btRevLanguagePair.DropDownItems.Count > 0 && (!btRevLanguagePair.DropDownItems[0].Equals(fMenuNoTranslation)))
        {
            btRevLanguagePair.DropDownItems.Insert(0, fMenuNoTranslation);
            btRevLanguagePair.DropDownItems.Insert(1, new ToolStripSeparator());
        }
        return true;
    }

    /// <summary>
    /// Web-side counterpart of SetPair for btLanguagePair and btTranslateStyle. It has no "no
    /// translation" item and returns true on every path.
    /// </summary>
    private bool SetPair2(string pair, bool forceUpdate)
    {
        // pair is in the form English to Japanese
        if (fCurrentWebLanguagePair != pair || forceUpdate)
        {
            fCurrentWebLanguagePair = pair;
            fLanguagePairWebMenu.CurrentLanguagePair = fCurrentWebLanguagePair;

            // スタイルの取得
            object objstyles = fXlateHelper.GetPrefsNames(fCurrentWebLanguagePair);
            m_styles2 = objstyles as Array;

            // スタイルチェック
            ArrayList tmp = new ArrayList(m_styles2.Length);
            tmp.AddRange(m_styles2);
            if (!tmp.Contains(fCurrentWebStyleName))
            {
                fCurrentWebStyleName = "";
            }
            object objUIstyles = fXlateHelper.GetUIPrefsNames2(fCurrentWebLanguagePair, objstyles);
            m_uiStyles2 = objUIstyles as Array;

            SetupStyleMenu2(fCurrentWebLanguagePair);

            // Forced even when the style name is unchanged, so the helper's engine is reset to the
            // new web pair and the style button label is rebuilt.
            SetStyle2(fCurrentWebStyleName, true);
        }
        return true;
    }

    /// <summary>
    /// Only the web side is reloaded here; the search-side style list is rebuilt the next time
    /// SetPair runs with a change or with forceUpdate.
    /// </summary>
    private void styleNameWatcher_RegistryChanged(object sender, EventArgs e)
    {
        // 英和のスタイルを更新すると、和英のスタイルも一時的に更新されてしまう
        // 再検索すると正しい値にもどる
        SetPair2(fCurrentWebLanguagePair, true);
    }

    /// <summary>
    /// Removes the items above the first separator (the previous pair's styles) and inserts the new
    /// ones at the top, keeping the separator and the style-manager item below. Example: [s1, s2,
    /// separator, manager] stops the first loop at i = 2, and the second loop removes index 1 and
    /// then 0. Each new item shows the label and keeps the internal name in Tag.
    /// </summary>
    private void SetupStyleMenu(string pair)
    {
        int i;
        for (i = 0; i < btRevTranslateStyle.DropDownItems.Count; i++)
        {
            ToolStripItem tsi = btRevTranslateStyle.DropDownItems[i];
            if (tsi is ToolStripSeparator)
            {
                break;
            }
        }
        // Counting down keeps the remaining indexes valid while items are removed. If no separator
        // exists, i starts at Count and every item is removed.
        for (i--; i >= 0; i--)
        {
            btRevTranslateStyle.DropDownItems.RemoveAt(i);
        }

        // スタイルメニューを翻訳スタイルメニューに追加
        for (i = 0; i < m_styles.Length; ++i)
        {
            ToolStripMenuItem menuItem = new ToolStripMenuItem();
            menuItem.Text = (string)m_uiStyles.GetValue(i);
            menuItem.Tag = m_styles.GetValue(i);
            menuItem.Click += new EventHandler(TranslateStyle_Click);

            btRevTranslateStyle.DropDownItems.Insert(i, menuItem);
        }
    }

    /// <summary>
    /// Same rebuild for btTranslateStyle, whose items route clicks to the web-side handler.
    /// </summary>
    private void SetupStyleMenu2(string pair)
    {
        int i;
        for (i = 0; i < btTranslateStyle.DropDownItems.Count; i++)
        {
            ToolStripItem tsi = btTranslateStyle.DropDownItems[i];
            if (tsi is ToolStripSeparator)
            {
                break;
            }
        }
        for (i--; i >= 0; i--)
        {
            btTranslateStyle.DropDownItems.RemoveAt(i);
        }

        // スタイルメニューをページ翻訳スタイルメニューに追加
        for (i = 0; i < m_styles2.Length; ++i)
        {
            ToolStripMenuItem menuItem = new ToolStripMenuItem();
            menuItem.Text = (string)m_uiStyles2.GetValue(i);
            menuItem.Tag = m_styles2.GetValue(i);
            menuItem.Click += new EventHandler(TranslateStyle_Click2);

            btTranslateStyle.DropDownItems.Insert(i, menuItem);
        }
    }

    /// <summary>
    /// The internal style name travels in the menu item's Tag; the visible text is only the label.
    /// </summary>
    private void TranslateStyle_Click(object sender, EventArgs e)
    {
        // クリックされたメニューのスタイル名を設定する
        ToolStripItem tsi = (ToolStripItem)sender;
        string newStyle = (string)tsi.Tag;
        SetStyle(newStyle, false);
    }

    private void TranslateStyle_Click2(object sender, EventArgs e)
    {
        // クリックされたメニューのスタイル名を設定する
        ToolStripItem tsi = (ToolStripItem)sender;
        string newStyle = (string)tsi.Tag;
        SetStyle2(newStyle, false);
    }

    /// <summary>
    /// Applies a search-side style when it changes or forceUpdate is set. It sets the helper's
    /// engine to the search pair with that style, shows the label on the button trimmed to
    /// kStyleNameWidth, and checks only the style item whose Tag matches. It returns true on every
    /// path.
    /// </summary>
    private bool SetStyle(string style, bool forceUpdate)
    {
        if (fCurrentStyleName != style || forceUpdate)
        {
            fCurrentStyleName = style;
            fXlateHelper.SetEnginePairAndPrefs(fCurrentLanguagePair, fCurrentStyleName);

            // style could be not exist ... because registered style could be removed
            string uiStyle = GetUIStyle(fCurrentStyleName);   // スタイルラベル
            if (uiStyle == string.Empty)
            {
                uiStyle = fCurrentStyleName;   // スタイル名
            }

            // メニューから押下されたアイテムの Checked を設定する
            btRevTranslateStyle.Text = StrUtil.MakeUIString(this, uiStyle, btRevTranslateStyle.Font, kStyleNameWidth);
            // The scan stops at the separator, so only style items are checked or unchecked and
            // the style-manager item is left alone.
            foreach (ToolStripItem tsi in btRevTranslateStyle.DropDownItems)
            {
                if (tsi is ToolStripSeparator)
                {
                    break;
                }
                ToolStripMenuItem menuItem = tsi as ToolStripMenuItem;
                if ((string)menuItem.Tag == fCurrentStyleName)
                {
                    menuItem.Checked = true;
                }
                else
                {
                    menuItem.Checked = false;
                }
            }
        }
        return true;
    }

    /// <summary>
    /// Web-side counterpart of SetStyle: same steps on btTranslateStyle using
    /// fCurrentWebLanguagePair.
    /// </summary>
    private bool SetStyle2(string style, bool forceUpdate)
    {
        if (fCurrentWebStyleName != style || forceUpdate)
        {
            fCurrentWebStyleName = style;
            fXlateHelper.SetEnginePairAndPrefs(fCurrentWebLanguagePair, fCurrentWebStyleName);

            // style could be not exist ... because registered style could be removed
            string uiStyle = GetUIStyle2(fCurrentWebStyleName);   // スタイルラベル
            if (uiStyle == string.Empty)
            {
                uiStyle = fCurrentWebStyleName;   // スタイル名
            }
            btTranslateStyle.Text = StrUtil.MakeUIString(this, uiStyle, btTranslateStyle.Font, kStyleNameWidth);
            foreach (ToolStripItem tsi in btTranslateStyle.DropDownItems)
            {
                if (tsi is ToolStripSeparator)
                {
                    break;
                }
                ToolStripMenuItem menuItem = tsi as ToolStripMenuItem;
                if ((string)menuItem.Tag == fCurrentWebStyleName)
                {
                    menuItem.Checked = true;
                }
                else
                {
                    menuItem.Checked = false;
                }
            }
        }
        return true;
    }

    /// <summary>
    /// Linear exact-match search. It returns the label at the same index in m_uiStyles, or the
    /// empty string when the name is not found, for example an empty style name. Callers then show
    /// the raw name.
    /// </summary>
    private string GetUIStyle(string style)
    {
        for (int i = 0; i < m_styles.Length; i++)
        {
            string styleName = (string)m_styles.GetValue(i);
            if (styleName == style) // exact match
            {
                return (string)m_uiStyles.GetValue(i);
            }
        }
        return string.Empty;
    }

    /// <summary>
    /// Same lookup over the web-side arrays.
    /// </summary>
    private string GetUIStyle2(string style)
    {
        for (int i = 0; i < m_styles2.Length; i++)
        {
            string styleName = (string)m_styles2.GetValue(i);
            if (styleName == style) // exact match
            {
                return (string)m_uiStyles2.GetValue(i);
            }
        }
        return string.Empty;
    }

    /// <summary>
    /// Both style-manager items share this handler; the sender decides whether the search-side or
    /// the web-side pair and style are passed on.
    /// </summary>
    private void Style_StyleManager_Click(object sender, EventArgs e)
    {
        if (sender.Equals(miStyleManager))
        {
            StyleManagerCommand(fCurrentLanguagePair, fCurrentStyleName);
        }
        else if (sender.Equals(miStyleManager2))
        {
            StyleManagerCommand(fCurrentWebLanguagePair, fCurrentWebStyleName);
        }
    }

    private void StyleManagerCommand(string languagePair, string styleName)
    {
        if (fXlateHelper != null)
        {
            // The form's window handle is passed as the first argument, next to the pair and style
            // to open.
            fXlateHelper.ShowTranslationStyleManager(Handle.ToInt32(), 0, languagePair, styleName);
        }
    }

    #endregion

    #region 検索

    /// <summary>
    /// 語彙翻訳を適応するかどうかを設定する<br />
    /// このメソッド内で、語彙翻訳の可否による UI 構成を実行する
    /// </summary>
    /// <param name="bUseTranslation"></param>
    /// <param name="languagePair"></param>
    /// <param name="forceUpdate"></param>
    private void SetUseTranslationSeach(bool bUseTranslation, string languagePair, bool forceUpdate)
    {
        // Does nothing unless the mode, the pair or forceUpdate differs. In the "off" branch the
        // pair argument is not stored, so fCurrentLanguagePair keeps its value.
        if (fUseTranslationSearch != bUseTranslation || fCurrentLanguagePair != languagePair || forceUpdate)
        {
            fUseTranslationSearch = bUseTranslation;

            // This branch expects the "no translation" item at index 0, which SetPair puts there;
            // its check mark, icon and text then stand for the whole button.
            if (!fUseTranslationSearch)
            {
                // Stare Changed from Term translation to Navigation
                // ボタン表示設定
                fLanguagePairMenu.ClearLanguageCheck();
                (btRevLanguagePair.DropDownItems[0] as ToolStripMenuItem).Checked = true;

                // The button gets its own copy of the icon rather than sharing btNoTranslation's
                // image instance.
                Image menuImage = btNoTranslation.Image.Clone() as Image;
                btRevLanguagePair.Image = menuImage;
                btRevLanguagePair.ToolTipText = fMenuNoTranslation.Text;
                btRevTranslateStyle.Enabled = fUseTranslationSearch;
                btRevTranslateStyle.Text = fMenuNoTranslation.Text;

                // Key Reset
                RemoveTerms(tsTranslationSearch);
            }
            else
            {
                // Stare Changed from Navigation to Term translation
                if (btRevLanguagePair.DropDownItems.Count > 0 && btRevLanguagePair.DropDownItems[0].Equals(fMenuNoTranslation))
                {
                    // Two removals at index 0 take out the "no translation" item and then the
                    // separator that moved up into its place; SetPair below puts both back at the
                    // top.
                    btRevLanguagePair.DropDownItems.RemoveAt(0);
                    btRevLanguagePair.DropDownItems.RemoveAt(0);
                    fMenuNoTranslation.Checked = false;
                }

                // メニューのチェックをクリアして、必要なメニューのみチェック
                fLanguagePairMenu.CurrentLanguagePair = "";
                fLanguagePairMenu.CurrentLanguagePair = languagePair;

                btRevTranslateStyle.Enabled = fUseTranslationSearch;

                // forceUpdate true reloads the styles and the engine for this pair even when it
                // equals fCurrentLanguagePair.
                SetPair(languagePair, true);
            }
        }
    }

    /// <summary>
    /// 検索ボタンが押されたら検索する
    /// </summary>
    private void btSearch_ButtonClick(object sender, EventArgs e)
    {
        // GoSearch checks again that there is text, so a stale click on an empty box does nothing.
        GoSearch();
    }

    /// <summary>
    /// 検索するテキストが更新されたら検索ボタンの Enable を変更する
    /// </summary>
    private void txSource_TextChanged(object sender, EventArgs e)
    {
        // Tabs and line breaks, for example in pasted multi-line text, are replaced with spaces
        // before the button state is decided.
        StrUtil.FormatToolStripComboBoxString(
            txSource,
            new char[] { '\t', '\r', '\n' },
            " ");
        // The search button's Enabled state is also the gate that GoSearch and the Return key
        // check.
        btSearch.Enabled = (txSource.Text.Length > 0);
    }

    private void txSource_KeyDown(object sender, KeyEventArgs e)
    {
        // Suppressing the key press keeps Return from being processed further by the combo box.
        // The flag records that Return went down while a search was possible, and the search
        // itself runs on key up.
        if (e.KeyCode == Keys.Return)
        {
            e.SuppressKeyPress = true;
            if (btSearch.Enabled)
            {
                fEnterKey = true;
            }
        }
    }

    private void txSource_KeyUp(object sender, KeyEventArgs e)
    {
        // A key-up with no matching key-down, for example when Return was pressed in another
        // window, does nothing.
        if (fEnterKey && e.KeyCode == Keys.Return)
        {
            fEnterKey = false;
            e.Handled = true;

            GoSearch();
        }
    }

    #endregion


    #region Web翻訳

    private void miAutoTranslateWeb_CheckedChanged(object sender, EventArgs e)
    {
        fAutoTranslateWeb = miAutoTranslateWeb.Checked;
    }

    #endregion

    #region 検索／ナビ

    /// <summary>
    /// Both toolbars are disabled during the search and re-enabled in finally, even when the search
    /// throws. lblNotFound is reset first, because TranslateTerms sets it when no word remains and
    /// that decides whether the text enters the history.
    /// </summary>
    private void GoSearch()
    {
        if (btSearch.Enabled && (txSource.Text.Length > 0))
        {
            this.tsTranslationSearch.Enabled = false;
            this.tsWebBrowser.Enabled = false;

            try
            {
                lblNotFound.Visible = false;
                if (fUseTranslationSearch)
                {
                    // サーチ翻訳
                    TranslateTerms(txSource.Text);
                }
                else
                {
                    // 普通のナビ
                    GoNavigate(txSource.Text);
                }

                // 履歴に登録
                if (!lblNotFound.Visible)
                {
                    AddHistory(txSource);
                }
            }
            finally
            {
                this.tsTranslationSearch.Enabled = true;
                this.tsWebBrowser.Enabled = true;
            }
        }
    }

    /// <summary>
    /// Moves the text to the top of the drop-down list with no duplicates, capped at
    /// MaxDropDownItems (10). Example: a new word with 10 entries removes index 9 and inserts at 0,
    /// leaving 10. A word already present is removed first, so no trimming happens.
    /// </summary>
    private void AddHistory(ToolStripComboBox cbText)
    {
        string lastItem = cbText.Text;

        int index = cbText.Items.IndexOf(cbText.Text);
        if (index >= 0)
        {
            cbText.Items.RemoveAt(index);
        }
        if (cbText.Items.Count >= cbText.MaxDropDownItems)
        {
            cbText.Items.RemoveAt(cbText.MaxDropDownItems - 1);
        }
        cbText.Items.Insert(0, lastItem);

        // 入力されていた言葉を戻す
        cbText.Text = lastItem;
    }

    private void GoNavigate(string text)
    {
        if (text.Length > 0)
        {
            SearchSite site = bindingSourceSites.Current as SearchSite;
            if (site != null)
            {
                // Auto-translation is requested for sites in any language but Japanese when that
                // setting is on; webBrowser_DocumentCompleted acts on the flag.
                this.fForceTranslateNavigation = fAutoTranslateWeb && (fSearchSites[fCurrentSearchSite].Lang != "Japanese");
                string address = site.Url;

                // The text is escaped as a query value, so '#', '&' and '+' stay part of it.
                address += Uri.EscapeDataString(text);
                // Example: a site URL ending in a query parameter plus the text "red car" ends
                // with "red%20car".
                Navigate(address);
            }
        }
    }

    private void Navigate(string address)
    {
        if (String.IsNullOrEmpty(address)) return;
        if (address.Equals("about:blank")) return;
        if (!address.StartsWith("http://") && !address.StartsWith("https://"))
        {
            address = "http://" + address;
        }

        try
        {
            // Spaces and quotes are percent-encoded, and escapes already in the address are kept.
            // An address that cannot be escaped is dropped without navigating.
            string encodedString = new Uri(address).AbsoluteUri;
            webBrowser.Navigate(encodedString);
        }
        catch (UriFormatException)
        {
        }
    }
    #endregion

    #region サーチ翻訳
    /// <summary>
    /// サーチ翻訳
    /// </summary>
    /// <param name="srcText"></param>
    /// <returns></returns>
    private void TranslateTerms(string srcText)
    {
        // The helper's engine is set to the search pair before any lookup. LookupWords may switch
        // it to a pivot pair, and it switches it back itself for each word.
        fXlateHelper.SetEnginePairAndPrefs(fCurrentLanguagePair, fCurrentWebStyleName);

        // Buttons from the previous search are removed and unsubscribed before new ones are added.
        RemoveTerms(tsTranslationSearch);

        MatchCollection matches = this.AnalyzeTerm(srcText);
        foreach (Match match in matches)
        {
            string term = match.Groups["word"].Value;

            this.AddTranslateTerm(term, tsTranslationSearch);
        }

        // Toolbar recalcurate
        tsTranslationSearch.Size = new System.Drawing.Size(tsTranslationSearch.Size.Width + 1, tsTranslationSearch.Size.Height);
        tsTranslationSearch.Size = new System.Drawing.Size(tsTranslationSearch.Size.Width - 1, tsTranslationSearch.Size.Height);

        // Handlers are attached only after every button has its initial text, so building the
        // buttons triggers no searches. One search is then started explicitly below.
        foreach (ToolStripDropDownButton term in fTermButtons)
        {
            term.TextChanged += new EventHandler(listTranslated_TextChanged);
        }
        // There are no buttons when the text has no word characters, or when every word lacked a
        // hit while fSearchOriginalTerm was off. GoSearch then sees lblNotFound and skips the
        // history.
        if (fTermButtons.Count > 0)
        {
            // Go Search
            listTranslated_TextChanged(this, new EventArgs());
        }
        else
        {
            lblNotFound.Visible = true;
        }
    }

    /// <summary>
    /// Remove all terms in toolbar.
    /// </summary>
    /// <param name="aToolbar"></param>
    private void RemoveTerms(ToolStrip aToolbar)
    {
        // Key Reset
        foreach (ToolStripDropDownButton term in fTermButtons)
        {
            // Removing a new delegate for the same target and method detaches the one added in
            // TranslateTerms, so removed buttons no longer trigger searches.
            term.TextChanged -= new EventHandler(listTranslated_TextChanged);
        }

        // Walks backwards so removals do not shift the items still to be visited. Only buttons
        // held in fTermButtons are removed, so designer drop-downs such as btSearchSite stay.
        for (int i = aToolbar.Items.Count - 1; i >= 0; i--)
        {
            ToolStripItem c = aToolbar.Items[i];
            if (c.GetType() == typeof(ToolStripDropDownButton) && fTermButtons.Contains((ToolStripDropDownButton)c))
            {
                aToolbar.Items.RemoveAt(i);
            }
        }
        fTermButtons.Clear();
    }

    /// <summary>
    /// 原稿を単語単位で分割する
    /// </summary>
    /// <param name="srcText"></param>
    /// <returns></returns>
    private MatchCollection AnalyzeTerm(string srcText)
    {
        // Each run of word characters between word boundaries is one term; spaces and punctuation
        // are dropped. Example: "red-car, fast" gives "red", "car" and "fast".
        Regex MatchTerm = new Regex(
            @"\b(?<word>\w+)\b",
            RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.Singleline);

        return MatchTerm.Matches(srcText);
    }

    /// <summary>
    /// ページ翻訳スタイルで、単語または熟語の翻訳データを返す
    /// </summary>
    /// <param name="aWord">検索する語</param>
    /// <returns>翻訳結果を含むコレクション</returns>
    private ArrayList LookupWords(string aWord)
    {
        // Exact-match lookup whose results are collected in order without duplicates. A search
        // pair that is not in fRealEngines is handled by a pivot: the word is looked up in
        // "Japanese to English", and each English result is then looked up in "English to <site
        // language>". Example: for a French site, a Japanese word's English hits are each looked
        // up into French, and the distinct French results are returned.
        ArrayList listWords = new ArrayList(100);

        bool revertPair = !fRealEngines.Contains(fCurrentLanguagePair);
        if (revertPair)
        {
            fXlateHelper.SetEnginePairAndPrefs("Japanese to English", fCurrentWebStyleName);
        }

        object TextFound = new object();
        object TextFound2 = new object();
        object TextFunc = new object();
        // The second out argument, TextFound2, carries the result strings this method uses; n is
        // the number of hits.
        int n = fXlateHelper.LookupWords(aWord, "SourceText", "ExactMatch", "AnyPOS", ref TextFound, ref TextFound2, ref TextFunc);

        // Nothing is added unless there is at least one hit and a non-null result array, so a word
        // with no hits returns an empty list.
        if (n > 0 && TextFound2 != null)
        {
            if (revertPair)
            {
                // 英日から、英欧へのエンジン切り替え
                string pair = "English to " + fSearchSites[fCurrentSearchSite].Lang;
                // The pivot lookup runs with an empty style name.
                fXlateHelper.SetEnginePairAndPrefs(pair, "");

                // In the pivot step the result strings arrive in TextUnused, which takes the place
                // of TextFound2 from the first lookup.
                object TextUnused = new object();
                foreach (string txt in (Array)TextFound2)
                {
                    // 見つかった英語を英欧翻訳する
                    n = fXlateHelper.LookupWords(txt, "SourceText", "ExactMatch", "AnyPOS", ref TextFound, ref TextUnused, ref TextFunc);
                    if (n > 0 && TextUnused != null)
                    {
                        foreach (string tranText in (Array)TextUnused)
                        {
                            if (!listWords.Contains(tranText))
                            {
                                listWords.Add(tranText);
                            }
                        }
                    }
                }
            }
            else
            {
                foreach (string txt in (Array)TextFound2)
                {
                    if (!listWords.Contains(txt))
                    {
                        listWords.Add(txt);
                    }
                }
            }
        }
        return listWords;
    }

    /// <summary>
    /// Builds one word button: dictionary results first in the style font, then the original word
    /// last in the dictionary font. A word with no results is skipped unless fSearchOriginalTerm is
    /// set.
    /// </summary>
    private void AddTranslateTerm(string aWord, ToolStrip aToolbar)
    {
        ArrayList foundTexts = LookupWords(aWord);
        int cnt = foundTexts.Count;
        if (!fSearchOriginalTerm && cnt <= 0)
        {
            return;
        }

        string DictionaryFontName = null;
        string StyleFontName = null;
        int DictionaryFontSize = 0;
        int StyleFontSize = 0;

        // Font names and sizes come from the helper for the search pair; they fill the four
        // variables that are initialised just above.
        fXlateHelper.GetAppFontInfo(fCurrentLanguagePair, ref DictionaryFontName, ref StyleFontName, ref DictionaryFontSize, ref StyleFontSize);

        ToolStripItem tsi;
        ToolStripDropDownButton listTranslated = new ToolStripDropDownButton();
        // This Name is also the UIParts string that guidance scenario 3 uses to find the word
        // buttons.
        listTranslated.Name = "listTranslated";
        listTranslated.AutoSize = true;

        // Add Found Term
        if (foundTexts != null)
            foreach (string tranText in foundTexts)
            {
                tsi = listTranslated.DropDownItems.Add(tranText);
                tsi.Font = new Font(StyleFontName, StyleFontSize);
            }

        // Add Source Term
        tsi = listTranslated.DropDownItems.Add(aWord);
        tsi.Font = new Font(DictionaryFontName, DictionaryFontSize);

        listTranslated.DropDownItemClicked += new ToolStripItemClickedEventHandler(listTranslated_DropDownItemClicked);
        listTranslated.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
        // The first drop-down item becomes the shown text, so the first translation is preferred
        // and the original word is shown only when nothing was found.
        listTranslated.Text = listTranslated.DropDownItems[0].Text;
        // The hidden lblDummy label supplies the image shown on every word button.
        listTranslated.Image = lblDummy.Image;
        aToolbar.Items.Add(listTranslated);
        // AutoSize is turned off only after the item is on the toolbar, then the height is matched
        // to the first toolbar item so the row stays even.
        listTranslated.AutoSize = false;
        listTranslated.Height = aToolbar.Items[0].Height;
        fTermButtons.Add(listTranslated);
    }

    /// <summary>
    /// Called once directly by TranslateTerms, then again whenever any word button's Text changes.
    /// Choosing another translation for one word therefore searches again with every button's
    /// current text.
    /// </summary>
    private void listTranslated_TextChanged(object sender, EventArgs e)
    {
        // 各単語はスペースで分かれている
        StringBuilder cb = new StringBuilder(1024);
        // Each term is quoted and followed by a space. For example "red" and "car" give "\"red\"
        // \"car\" " with a trailing space, which GoNavigate escapes.
        foreach (ToolStripDropDownButton term in fTermButtons)
        {
            cb.Append('"');
            cb.Append(term.Text);
            cb.Append("\" ");
        }
        // The builder is empty only when there are no word buttons, and then no navigation
        // happens.
        if (cb.Length > 0)
        {
            GoNavigate(cb.ToString());
        }
    }

    /// <summary>
    /// AutoSize is switched on just long enough for the width to fit the chosen text, then the
    /// saved height is restored so the row stays even. Setting Text raises TextChanged, which
    /// starts the new search.
    /// </summary>
    private void listTranslated_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
    {
        ToolStripDropDownButton button = (ToolStripDropDownButton)sender;

        int h = button.Height;
        button.AutoSize = true;
        button.Text = e.ClickedItem.Text;
        button.AutoSize = false;
        button.Height = h;
    }

    #endregion

    #region サーチ翻訳以外の翻訳処理

    /// <summary>
    /// These Tags link the three type items to WebTranslationType values; the two methods that
    /// handle those items cast the Tag back.
    /// </summary>
    private void SetupTranslationPageType()
    {
        btTranslatePage.Tag = WebTranslationType.Page;
        btTranslateInterlinear.Tag = WebTranslationType.InterlinearPage;
        btTranslateHeaderLink.Tag = WebTranslationType.HeaderOnly;
    }
    #endregion

    #region Webブラウザイベントハンドラ

    // Webブラウザの制御
    private void webBrowser_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
    {
        // Automatic translation starts only for a real, untranslated, non-blank page when the flag
        // is set and no translation is running. TranslateWebPage returns true when it started one,
        // and the flag is cleared after the attempt.
        bool bRedirect = false;
        if (e.Url != null && !IsTranslatedUri(e.Url) && e.Url.ToString() != "about:blank" && fForceTranslateNavigation &&
                string.IsNullOrEmpty(fTranslatingUrl))
        {
            bRedirect = TranslateWebPage(fCurrentWebLanguagePair, fCurrentWebStyleName, fCurrentWebTranslationType);
            fForceTranslateNavigation = false;
        }

        // Cleared on every completed document, so the next navigation that is not a history move
        // decides auto-translation again.
        fBackAndPrevNavigation = false;
        // With no translation running, fTranslatingUrl is empty and Contains("") is true, so every
        // normal completion re-enables the controls. While a translation runs, only a completed
        // URL containing the recorded host, path and query does. That includes a translated URL
        // that embeds the original address.
        if (!bRedirect && ( e.Url != null && e.Url.AbsoluteUri.Contains(this.fTranslatingUrl) ) )
        {
            // A blank page completing in between does not end the running translation.
            if (e.Url.ToString() != "about:blank")
            {
                this.fForceTranslateNavigation = false;
                this.fTranslatingUrl = "";
            }
            bool hasUrl = e.Url != null;

            // 戻る、進むボタン
            btGoBack.Enabled = webBrowser.CanGoBack;
            btGoForward.Enabled = webBrowser.CanGoForward;
            // メニュー
            btLanguagePair.Enabled = hasUrl;
            btTranslateStyle.Enabled = hasUrl;
            btTranslateWeb.Enabled = true;
            btStopTranslate.Enabled = false;
            // Internet Explorer へ送信ボタン
            btSendBrowser.Enabled = hasUrl;

            // サーチ翻訳
            tsTranslationSearch.Enabled = true;
        }
    }

    /// <summary>
    /// Translated pages are recognised by this marker in their URL; the original address follows
    /// the last '|' (see GetOriginalUri).
    /// </summary>
    private bool IsTranslatedUri(Uri address)
    {
        return address.ToString().Contains("K15WebTrans|");
    }

    private string GetOriginalUri(Uri address)
    {
        string url = address.ToString();
        int pos = url.LastIndexOf('|');
        if (pos >= 0)
        {
            return url.Substring(pos + 1);
        }
        return "";
    }

    /// <summary>
    /// A fresh navigation (not a history move, not already flagged, not a translated page, not
    /// blank) recomputes the auto-translate flag from the setting and the current site's language.
    /// The controls are then disabled until the document completes or loading is stopped.
    /// </summary>
    private void webBrowser_Navigating(object sender, WebBrowserNavigatingEventArgs e)
    {
        // Web翻訳の設定
        if (!fBackAndPrevNavigation && !fForceTranslateNavigation && !IsTranslatedUri(e.Url) && e.Url.ToString() != "about:blank")
        {
            fForceTranslateNavigation = fAutoTranslateWeb && (fSearchSites[fCurrentSearchSite].Lang != "Japanese");
        }

        tsTranslationSearch.Enabled = false;	// サーチ翻訳
        // 戻る、進むボタン
        btGoBack.Enabled = false;
        btGoForward.Enabled = false;
        // メニュー
        btLanguagePair.Enabled = false;
        btTranslateStyle.Enabled = false;
        btTranslateWeb.Enabled = false;
        // Internet Explorer へ送信ボタン
        btSendBrowser.Enabled = false;
    }

    private void webBrowser_Navigated(object sender, WebBrowserNavigatedEventArgs e)
    {
        // From this point the stop button can cancel the rest of the load.
        btStopTranslate.Enabled = true;
    }

    private void btGoBack_Click(object sender, EventArgs e)
    {
        // Marks the move as a history step so webBrowser_Navigating does not request automatic
        // translation for it.
        fBackAndPrevNavigation = true;
        webBrowser.GoBack();
    }

    private void btGoForward_Click(object sender, EventArgs e)
    {
        fBackAndPrevNavigation = true;
        webBrowser.GoForward();
    }
    #endregion

    #region Web翻訳

    /// <summary>
    /// The auto-translate toggle is handled by its own Click handler; the other items carry a
    /// WebTranslationType in their Tag.
    /// </summary>
    private void btTranslateWeb_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
    {
        if (!e.ClickedItem.Equals(miAutoTranslateWeb))
        {
            SetupTranslateWebDropDownItem(btTranslateWeb, (WebTranslationType)e.ClickedItem.Tag);
        }
    }

    /// <summary>
    /// Stores the chosen type, checks the matching item and copies its image and text onto the
    /// split button. The scan stops at the separator, so the auto-translate item below it keeps its
    /// own check state.
    /// </summary>
    private void SetupTranslateWebDropDownItem(ToolStripDropDownItem ddbutton, WebTranslationType type)
    {
        fCurrentWebTranslationType = type;
        foreach (ToolStripItem tsi in ddbutton.DropDownItems)
        {
            if (tsi is ToolStripSeparator)
            {
                break;
            }
            if (tsi is ToolStripMenuItem)
            {
                ToolStripMenuItem menuItem = tsi as ToolStripMenuItem;
                if ((WebTranslationType)menuItem.Tag == fCurrentWebTranslationType)
                {
                    menuItem.Checked = true;
                    ddbutton.Image = menuItem.Image;
                    ddbutton.Text = menuItem.Text;
                }
                else
                {
                    menuItem.Checked = false;
                }
            }
        }
    }

    /// <summary>
    /// On a page that is already translated, the original address is loaded with the force flag
    /// set, so it is translated again with the current settings when it completes. Otherwise the
    /// current page is translated right away.
    /// </summary>
    private void btTranslateWeb_Click(object sender, EventArgs e)
    {
        if (webBrowser != null && webBrowser.Url != null)
        {
            if (IsTranslatedUri(webBrowser.Url))
            {
                fForceTranslateNavigation = true;
                Navigate(GetOriginalUri(webBrowser.Url));
            }
            else
            {
                TranslateWebPage(fCurrentWebLanguagePair, fCurrentWebStyleName, fCurrentWebTranslationType);
            }
        }
    }

    private bool TranslateWebPage(string languagePair, string styleName, WebTranslationType translationType)
    {
        bool bRedirect = false;
        if (webBrowser != null && webBrowser.Document != null && webBrowser.ReadyState == WebBrowserReadyState.Complete &&
                !IsTranslatedUri(webBrowser.Url) && string.IsNullOrEmpty(fTranslatingUrl))
        {
            fTranslatingUrl = webBrowser.Url.Host + webBrowser.Url.PathAndQuery;
            fWebTranslatorHelper.TranslatePage(webBrowser, languagePair, styleName, translationType);
            bRedirect = true;
        }
        return bRedirect;
    }

    #endregion

    #region Internet Explorer へ送るボタンイベントハンドラ

    /// <summary>
    /// Opens the current address in the external browser; without a loaded document an information
    /// message is shown instead.
    /// </summary>
    private void btSendBrowser_Click(object sender, EventArgs e)
    {
        if (fWebTranslatorHelper != null)
        {
            if (webBrowser != null && webBrowser.Document != null)
            {
                fWebTranslatorHelper.NavigateInternetExplorer(webBrowser.Url.AbsoluteUri);
            }
            else
            {
                MessageBox.Show(this, Properties.Resources.kCannotSendPageToIE, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
    }
    #endregion

    private void btStopTranslate_Click(object sender, EventArgs e)
    {
        // After stopping, the same controls that DocumentCompleted would enable are re-enabled,
        // and the stop button is disabled.
        webBrowser.Stop();

        // 戻る、進むボタン
        btGoBack.Enabled = webBrowser.CanGoBack;
        btGoForward.Enabled = webBrowser.CanGoForward;
        // メニュー
        btLanguagePair.Enabled = true;
        btTranslateStyle.Enabled = true;
        btTranslateWeb.Enabled = true;
        btStopTranslate.Enabled = false;
        // Internet Explorer へ送信ボタン
        btSendBrowser.Enabled = true;

        // サーチ翻訳
        tsTranslationSearch.Enabled = true;
    }

    #region (+) メインフォームメニューイベント

    /// <summary>
    /// ドラッグドロップ処理
    /// </summary>
    private void MainForm_DragDrop(object sender, DragEventArgs e)
    {
        // Accepts dropped data in the "Text" format, allowing conversion from compatible formats.
        // Setting txSource.Text raises TextChanged, which normalises line breaks and enables the
        // search button before GoSearch checks it.
        IDataObject data = e.Data;
        if (data != null)
        {
            string value = data.GetData("Text", true) as string;
            if (value != null)
            {
                txSource.Text = value;
                GoSearch();
            }
        }
    }

    /// <summary>
    /// The copy effect is offered only when the "Text" format is available, with conversion
    /// allowed. Otherwise the effect is left unchanged.
    /// </summary>
    private void MainForm_DragEnter(object sender, DragEventArgs e)
    {
        IDataObject data = e.Data;
        if (data != null)
        {
            string[] formats = data.GetFormats(true);
            foreach (string n in formats)
            {
                if (n == "Text")
                {
                    e.Effect = DragDropEffects.Copy;   // カーソルをドラッグ可能にする
                    break;
                }
            }
        }
    }

    private void miHelp_Click(object sender, EventArgs e)
    {
        // The help file is expected beside the executable and named after it, so "App.exe" looks
        // for "App.exe.chm".
        Help.ShowHelp(this, Assembly.GetExecutingAssembly().Location + ".chm");
    }

    private void miAbout_Click(object sender, EventArgs e)
    {
        // Shown modally with this form as owner.
        AboutDlgForm dlg = new AboutDlgForm("KoryaV15", null, Assembly.GetExecutingAssembly());
        dlg.ShowDialog(this);
    }

    #endregion


    #region コリャ英和！ナビ かんたんガイド
    /// <summary>
    /// The scenario data is built only once, on the first press of the guide button, and reused
    /// afterwards.
    /// </summary>
    bool bLoadedScenario = false;

    private void btGuide_Click(object sender, EventArgs e)
    {
        // The scenarios must be assigned to the executor before guidance starts.
        LoadGuidanceScenario();
        guidanceExecutor.StartGuidance(this);
    }

    /// <summary>
    /// Builds five scenarios, each a sequence of scenes. A UIParts string matches a control's Name
    /// in this form, and an Event string names one of that control's events, so these strings have
    /// to follow any renaming. Scenes with a null control and Visible false are text-only steps.
    /// </summary>
    private void LoadGuidanceScenario()
    {
        if (!bLoadedScenario)
        {
            // Changing the search site: the site button is pointed out and its TextChanged event
            // is named, which SetSearchSiteImage raises when it writes the new site name.
            Guidance.Scene[] scene01 = new Guidance.Scene[] 
            { 
                new Guidance.Scene
                (
                /* Title   */"1. 検索サイトの変更",
                /* Detail  */"ツールバー上の検索サイトの選択ボタンをクリックして表示されるメニューから別の検索サイトを選択します。",
                /* UIParts */"btSearchSite",
                /* RelProp */null,
                /* Tooltip */"ToolTipText",
                /* Visible */true,
                /* Event   */"TextChanged"
                ),
                new Guidance.Scene
                (
                /* Title  */"2. 自動的に再検索します",
                /* Detail */"検索結果が表示されていれば、同じキーワードで再検索します。",
                /* UIParts*/null,
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/false,
                /* Event  */null
                ),
                new Guidance.Scene
                (
                /* Title  */"3. 検索されましたか？",
                /* Detail */"説明は以上です。\n閉じるボタンをクリックしてください。",
                /* UIParts*/null,
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/false,
                /* Event  */null
                ),
            };

            // Searching another phrase: the input box, then the search button with its Click
            // event.
            Guidance.Scene[] scene02 = new Guidance.Scene[] {
                new Guidance.Scene
                (
                /* Title  */"1. 検索する語句の入力",
                /* Detail */"ツールバー上の入力フィールドに検索する語句を入力します。",
                /* UIParts*/"txSource",
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/true,
                /* Event  */null
                ),
                new Guidance.Scene
                (
                /* Title  */"2. 検索の実行",
                /* Detail */"ツールバー上の検索ボタンをクリックします。",
                /* UIParts*/"btSearch",
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/true,
                /* Event  */"Click"
                ),
                new Guidance.Scene
                (
                /* Title  */"3. 検索されましたか？",
                /* Detail */"説明は以上です。\n閉じるボタンをクリックしてください。",
                /* UIParts*/null,
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/false,
                /* Event  */null
                ),
            };

            // Choosing another translation: points at the word buttons named "listTranslated" by
            // AddTranslateTerm, whose TextChanged event fires when another translation is picked.
            Guidance.Scene[] scene03 = new Guidance.Scene[] 
            { 
                new Guidance.Scene
                (
                /* Title  */"1. 検索結果を確認",
                /* Detail */"既に検索結果が表示されていることを確認してください。",
                /* UIParts*/null,
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/false,
                /* Event  */null
                ),
                new Guidance.Scene
                (
                /* Title  */"2. 別訳語の選択",
                /* Detail */"ツールバー上の検索キーワードをクリックして表示されるメニューから別の訳語を選択します。",
                /* UIParts*/"listTranslated",
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/true,
                /* Event  */"TextChanged"
                ),
                new Guidance.Scene
                (
                /* Title  */"3. 検索されましたか？",
                /* Detail */"説明は以上です。\n閉じるボタンをクリックしてください。",
                /* UIParts*/null,
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/false,
                /* Event  */null
                )
            };

            // Changing translation settings on the page toolbar. RelProp picks the drop-down arrow
            // or the button part of the split button, and EnabledChanged marks the step where
            // translation runs, since the button is disabled and re-enabled around loading.
            Guidance.Scene[] scene04 = new Guidance.Scene[] {
                new Guidance.Scene
                (
                /* Title  */"1. 検索結果を確認",
                /* Detail */"既に検索結果が表示されていることを確認してください。",
                /* UIParts*/null,
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/false,
                /* Event  */null
                ),
                new Guidance.Scene
                (
                /* Title  */"2. 翻訳方向を変更する場合",
                /* Detail */"ツールバー上の翻訳方向の選択ボタンをクリックして表示されるメニューから翻訳方向を選択します。",
                /* UIParts*/"btLanguagePair",
                /* RelProp*/null,
                /* Tooltip*/"ToolTipText",
                /* Visible*/true,
                /* Event  */"DropDownItemClicked"
                ),
                new Guidance.Scene
                (
                /* Title  */"3. 翻訳スタイルを変更する場合",
                /* Detail */"ツールバー上の翻訳スタイルの選択ボタンをクリックして表示されるメニューから翻訳スタイルを選択します。",
                /* UIParts*/"btTranslateStyle",
                /* RelProp*/null,
                /* Tooltip*/"Text",
                /* Visible*/true,
                /* Event  */"TextChanged"
                ),
                new Guidance.Scene
                (
                /* Title  */"4. 翻訳形式を変更する場合",
                /* Detail */"ツールバー上の翻訳ボタンの右の▼をクリックして表示されるメニューから翻訳形式を選択します。",
                /* UIParts*/"btTranslateWeb",
                /* RelProp*/"DropDownButtonBounds",
                /* Tooltip*/"ToolTipText",
                /* Visible*/true,
                /* Event  */"DropDownItemClicked"
                ),
                new Guidance.Scene
                (
                /* Title  */"5. 翻訳の実行",
                /* Detail */"ツールバー上の翻訳ボタンをクリックします。",
                /* UIParts*/"btTranslateWeb",
                /* RelProp*/"ButtonBounds",
                /* Tooltip*/null,
                /* Visible*/true,
                /* Event  */"EnabledChanged"
                ),
                new Guidance.Scene
                (
                /* Title  */"6. 翻訳されましたか？",
                /* Detail */"説明は以上です。\n閉じるボタンをクリックしてください。",
                /* UIParts*/null,
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/false,
                /* Event  */null
                ),
            };

            // Sending the result to the external browser through btSendBrowser's Click event.
            Guidance.Scene[] scene05 = new Guidance.Scene[] {
                new Guidance.Scene
                (
                /* Title  */"1. 検索結果を確認",
                /* Detail */"既に検索結果または翻訳結果が表示されていることを確認してください。",
                /* UIParts*/null,
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/false,
                /* Event  */null
                ),
                new Guidance.Scene
                (
                /* Title  */"2. Internet Explorerへ転送",
                /* Detail */"ツールバー上のInternet Explorerへ転送ボタンをクリックします。",
                /* UIParts*/"btSendBrowser",
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/true,
                /* Event  */"Click"
                ),
                new Guidance.Scene
                (
                /* Title  */"3. 転送されましたか？",
                /* Detail */"説明は以上です。\n閉じるボタンをクリックしてください。",
                /* UIParts*/null,
                /* RelProp*/null,
                /* Tooltip*/null,
                /* Visible*/false,
                /* Event  */null
                ),
            };

            // Each scenario pairs a title with its scenes; the second argument is an empty string
            // for all five.
            Guidance.Scenario scenario0 =
                new Guidance.Scenario("検索サイトを変更するには", "", scene01);
            Guidance.Scenario scenario1 =
                new Guidance.Scenario("別の語句を検索するには", "", scene02);
            Guidance.Scenario scenario2 =
                new Guidance.Scenario("別の訳語で検索するには", "", scene03);
            Guidance.Scenario scenario3 =
                new Guidance.Scenario("モードを変えて翻訳するには", "", scene04);
            Guidance.Scenario scenario4 =
                new Guidance.Scenario("結果をInternet Explororに表示するには", "", scene05);

            Guidance.ScenarioCollection scenarioCollection = new Guidance.ScenarioCollection();
            scenarioCollection.Add(scenario0);
            scenarioCollection.Add(scenario1);
            scenarioCollection.Add(scenario2);
            scenarioCollection.Add(scenario3);
            scenarioCollection.Add(scenario4);
            // The flag is set only after the executor holds the collection, so a failure while
            // building leaves the data to be rebuilt on the next press.
            this.guidanceExecutor.GuidanceData = scenarioCollection;
            bLoadedScenario = true;
        }
    }

    #endregion
}
}
