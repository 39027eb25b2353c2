using DalleTia.Guidance;
namespace DalleTia.SearchTranslator
{
    partial class MainForm
    {
        /// <summary>
        /// 必要なデザイナ変数です。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 使用中のリソースをすべてクリーンアップします。
        /// </summary>
        /// <param name="disposing">マネージ リソースが破棄される場合 true、破棄されない場合は false です。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows フォーム デザイナで生成されたコード

        /// <summary>
        /// デザイナ サポートに必要なメソッドです。このメソッドの内容を
        /// コード エディタで変更しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.toolControlContainer = new System.Windows.Forms.ToolStripContainer();
            this.statusStrip = new System.Windows.Forms.StatusStrip();
            this.lblNotFound = new System.Windows.Forms.ToolStripStatusLabel();
            this.tsWebBrowser = new System.Windows.Forms.ToolStrip();
            this.btGoBack = new System.Windows.Forms.ToolStripButton();
            this.btGoForward = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.btLanguagePair = new System.Windows.Forms.ToolStripDropDownButton();
            this.btTranslateStyle = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.miStyleManager2 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.btTranslateWeb = new System.Windows.Forms.ToolStripSplitButton();
            this.btTranslatePage = new System.Windows.Forms.ToolStripMenuItem();
            this.btTranslateInterlinear = new System.Windows.Forms.ToolStripMenuItem();
            this.btTranslateHeaderLink = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.miAutoTranslateWeb = new System.Windows.Forms.ToolStripMenuItem();
            this.btStopTranslate = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
            this.btSendBrowser = new System.Windows.Forms.ToolStripButton();
            this.btHelp = new System.Windows.Forms.ToolStripDropDownButton();
            this.miHelp = new System.Windows.Forms.ToolStripMenuItem();
            this.miAbout = new System.Windows.Forms.ToolStripMenuItem();
            this.btGuide = new System.Windows.Forms.ToolStripButton();
            this.webBrowser = new System.Windows.Forms.WebBrowser();
            this.tsTranslationSearch = new System.Windows.Forms.ToolStrip();
            this.btSearchSite = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.miSearchOriginalTerm = new System.Windows.Forms.ToolStripMenuItem();
            this.txSource = new System.Windows.Forms.ToolStripComboBox();
            this.btSearch = new System.Windows.Forms.ToolStripButton();
            this.btRevLanguagePair = new System.Windows.Forms.ToolStripDropDownButton();
            this.btRevTranslateStyle = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripSeparator13 = new System.Windows.Forms.ToolStripSeparator();
            this.miStyleManager = new System.Windows.Forms.ToolStripMenuItem();
            this.lblDummy = new System.Windows.Forms.ToolStripLabel();
            this.sepTarget = new System.Windows.Forms.ToolStripSeparator();
            this.btNoTranslation = new System.Windows.Forms.ToolStripDropDownButton();
            this.miNoTranslation = new System.Windows.Forms.ToolStripMenuItem();
            this.bindingSourceSites = new System.Windows.Forms.BindingSource(this.components);
            this.webResultView = new System.Windows.Forms.WebBrowser();
            this.guidanceExecutor = new DalleTia.Guidance.GuidanceExecutor(this.components);
            this.styleNameWatcher = new DalleTia.Controls.StyleNameWatcher(this.components);
            this.toolControlContainer.BottomToolStripPanel.SuspendLayout();
            this.toolControlContainer.ContentPanel.SuspendLayout();
            this.toolControlContainer.TopToolStripPanel.SuspendLayout();
            this.toolControlContainer.SuspendLayout();
            this.statusStrip.SuspendLayout();
            this.tsWebBrowser.SuspendLayout();
            this.tsTranslationSearch.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceSites)).BeginInit();
            this.SuspendLayout();
            // 
            // toolControlContainer
            // 
            // 
            // toolControlContainer.BottomToolStripPanel
            // 
            this.toolControlContainer.BottomToolStripPanel.Controls.Add(this.statusStrip);
            // 
            // toolControlContainer.ContentPanel
            // 
            this.toolControlContainer.ContentPanel.Controls.Add(this.tsWebBrowser);
            this.toolControlContainer.ContentPanel.Controls.Add(this.webBrowser);
            this.toolControlContainer.ContentPanel.Margin = new System.Windows.Forms.Padding(0);
            this.toolControlContainer.ContentPanel.Size = new System.Drawing.Size(540, 355);
            this.toolControlContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.toolControlContainer.LeftToolStripPanelVisible = false;
            this.toolControlContainer.Location = new System.Drawing.Point(0, 0);
            this.toolControlContainer.Margin = new System.Windows.Forms.Padding(0);
            this.toolControlContainer.Name = "toolControlContainer";
            this.toolControlContainer.RightToolStripPanelVisible = false;
            this.toolControlContainer.Size = new System.Drawing.Size(540, 400);
            this.toolControlContainer.TabIndex = 1;
            this.toolControlContainer.Text = "toolStripContainer1";
            // 
            // toolControlContainer.TopToolStripPanel
            // 
            this.toolControlContainer.TopToolStripPanel.Controls.Add(this.tsTranslationSearch);
            // 
            // statusStrip
            // 
            this.statusStrip.Dock = System.Windows.Forms.DockStyle.None;
            this.statusStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.lblNotFound});
            this.statusStrip.Location = new System.Drawing.Point(0, 0);
            this.statusStrip.Name = "statusStrip";
            this.statusStrip.Size = new System.Drawing.Size(540, 22);
            this.statusStrip.TabIndex = 2;
            this.statusStrip.Text = "statusStrip1";
            // 
            // lblNotFound
            // 
            this.lblNotFound.BackColor = System.Drawing.Color.Transparent;
            this.lblNotFound.Image = ((System.Drawing.Image)(resources.GetObject("lblNotFound.Image")));
            this.lblNotFound.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.lblNotFound.Name = "lblNotFound";
            this.lblNotFound.Size = new System.Drawing.Size(145, 17);
            this.lblNotFound.Text = "辞書に登録されていません。";
            this.lblNotFound.Visible = false;
            // 
            // tsWebBrowser
            // 
            this.tsWebBrowser.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsWebBrowser.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btGoBack,
            this.btGoForward,
            this.toolStripSeparator5,
            this.btLanguagePair,
            this.btTranslateStyle,
            this.toolStripSeparator3,
            this.btTranslateWeb,
            this.btStopTranslate,
            this.toolStripSeparator10,
            this.btSendBrowser,
            this.btHelp,
            this.btGuide});
            this.tsWebBrowser.Location = new System.Drawing.Point(0, 0);
            this.tsWebBrowser.Name = "tsWebBrowser";
            this.tsWebBrowser.Size = new System.Drawing.Size(540, 25);
            this.tsWebBrowser.Stretch = true;
            this.tsWebBrowser.TabIndex = 3;
            this.tsWebBrowser.Text = "toolStrip2";
            // 
            // btGoBack
            // 
            this.btGoBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btGoBack.Enabled = false;
            this.btGoBack.Image = ((System.Drawing.Image)(resources.GetObject("btGoBack.Image")));
            this.btGoBack.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btGoBack.Name = "btGoBack";
            this.btGoBack.Size = new System.Drawing.Size(23, 22);
            this.btGoBack.Text = "戻る";
            this.btGoBack.Click += new System.EventHandler(this.btGoBack_Click);
            // 
            // btGoForward
            // 
            this.btGoForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btGoForward.Enabled = false;
            this.btGoForward.Image = ((System.Drawing.Image)(resources.GetObject("btGoForward.Image")));
            this.btGoForward.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btGoForward.Name = "btGoForward";
            this.btGoForward.Size = new System.Drawing.Size(23, 22);
            this.btGoForward.Text = "進む";
            this.btGoForward.Click += new System.EventHandler(this.btGoForward_Click);
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(6, 25);
            // 
            // btLanguagePair
            // 
            this.btLanguagePair.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btLanguagePair.Image = ((System.Drawing.Image)(resources.GetObject("btLanguagePair.Image")));
            this.btLanguagePair.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btLanguagePair.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btLanguagePair.Name = "btLanguagePair";
            this.btLanguagePair.Size = new System.Drawing.Size(38, 22);
            this.btLanguagePair.Text = "言語";
            this.btLanguagePair.ToolTipText = "翻訳方向の選択";
            // 
            // btTranslateStyle
            // 
            this.btTranslateStyle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btTranslateStyle.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripSeparator1,
            this.miStyleManager2});
            this.btTranslateStyle.Image = ((System.Drawing.Image)(resources.GetObject("btTranslateStyle.Image")));
            this.btTranslateStyle.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btTranslateStyle.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btTranslateStyle.Name = "btTranslateStyle";
            this.btTranslateStyle.Size = new System.Drawing.Size(42, 22);
            this.btTranslateStyle.Text = "一般";
            this.btTranslateStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btTranslateStyle.ToolTipText = "翻訳時に使用する翻訳スタイルの選択";
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(182, 6);
            // 
            // miStyleManager2
            // 
            this.miStyleManager2.Name = "miStyleManager2";
            this.miStyleManager2.Size = new System.Drawing.Size(185, 22);
            this.miStyleManager2.Text = "翻訳スタイルの編集(&S)...";
            this.miStyleManager2.Click += new System.EventHandler(this.Style_StyleManager_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // btTranslateWeb
            // 
            this.btTranslateWeb.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btTranslatePage,
            this.btTranslateInterlinear,
            this.btTranslateHeaderLink,
            this.toolStripSeparator2,
            this.miAutoTranslateWeb});
            this.btTranslateWeb.Image = ((System.Drawing.Image)(resources.GetObject("btTranslateWeb.Image")));
            this.btTranslateWeb.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btTranslateWeb.Name = "btTranslateWeb";
            this.btTranslateWeb.Size = new System.Drawing.Size(91, 22);
            this.btTranslateWeb.Text = "ページ翻訳";
            this.btTranslateWeb.ButtonClick += new System.EventHandler(this.btTranslateWeb_Click);
            this.btTranslateWeb.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.btTranslateWeb_DropDownItemClicked);
            // 
            // btTranslatePage
            // 
            this.btTranslatePage.Image = ((System.Drawing.Image)(resources.GetObject("btTranslatePage.Image")));
            this.btTranslatePage.Name = "btTranslatePage";
            this.btTranslatePage.Size = new System.Drawing.Size(179, 22);
            this.btTranslatePage.Text = "訳文のみ";
            // 
            // btTranslateInterlinear
            // 
            this.btTranslateInterlinear.Image = ((System.Drawing.Image)(resources.GetObject("btTranslateInterlinear.Image")));
            this.btTranslateInterlinear.Name = "btTranslateInterlinear";
            this.btTranslateInterlinear.Size = new System.Drawing.Size(179, 22);
            this.btTranslateInterlinear.Text = "上下対訳";
            // 
            // btTranslateHeaderLink
            // 
            this.btTranslateHeaderLink.Image = ((System.Drawing.Image)(resources.GetObject("btTranslateHeaderLink.Image")));
            this.btTranslateHeaderLink.Name = "btTranslateHeaderLink";
            this.btTranslateHeaderLink.Size = new System.Drawing.Size(179, 22);
            this.btTranslateHeaderLink.Text = "ヘッダ・リンクタグのみ";
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(176, 6);
            // 
            // miAutoTranslateWeb
            // 
            this.miAutoTranslateWeb.CheckOnClick = true;
            this.miAutoTranslateWeb.Name = "miAutoTranslateWeb";
            this.miAutoTranslateWeb.Size = new System.Drawing.Size(179, 22);
            this.miAutoTranslateWeb.Text = "検索サイトの自動翻訳";
            this.miAutoTranslateWeb.Click += new System.EventHandler(this.miAutoTranslateWeb_CheckedChanged);
            // 
            // btStopTranslate
            // 
            this.btStopTranslate.Enabled = false;
            this.btStopTranslate.Image = ((System.Drawing.Image)(resources.GetObject("btStopTranslate.Image")));
            this.btStopTranslate.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btStopTranslate.Name = "btStopTranslate";
            this.btStopTranslate.Size = new System.Drawing.Size(49, 22);
            this.btStopTranslate.Text = "中止";
            this.btStopTranslate.Click += new System.EventHandler(this.btStopTranslate_Click);
            // 
            // toolStripSeparator10
            // 
            this.toolStripSeparator10.Name = "toolStripSeparator10";
            this.toolStripSeparator10.Size = new System.Drawing.Size(6, 25);
            // 
            // btSendBrowser
            // 
            this.btSendBrowser.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btSendBrowser.Enabled = false;
            this.btSendBrowser.Image = ((System.Drawing.Image)(resources.GetObject("btSendBrowser.Image")));
            this.btSendBrowser.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btSendBrowser.Name = "btSendBrowser";
            this.btSendBrowser.Size = new System.Drawing.Size(23, 22);
            this.btSendBrowser.Text = "Internet Explorerへ転送";
            this.btSendBrowser.Click += new System.EventHandler(this.btSendBrowser_Click);
            // 
            // btHelp
            // 
            this.btHelp.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.btHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btHelp.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miHelp,
            this.miAbout});
            this.btHelp.Image = ((System.Drawing.Image)(resources.GetObject("btHelp.Image")));
            this.btHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btHelp.Name = "btHelp";
            this.btHelp.Size = new System.Drawing.Size(29, 22);
            this.btHelp.Text = "ヘルプ";
            // 
            // miHelp
            // 
            this.miHelp.Image = ((System.Drawing.Image)(resources.GetObject("miHelp.Image")));
            this.miHelp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.miHelp.Name = "miHelp";
            this.miHelp.ShortcutKeys = System.Windows.Forms.Keys.F1;
            this.miHelp.Size = new System.Drawing.Size(161, 22);
            this.miHelp.Text = "ヘルプ(&H)...";
            this.miHelp.Click += new System.EventHandler(this.miHelp_Click);
            // 
            // miAbout
            // 
            this.miAbout.Name = "miAbout";
            this.miAbout.Size = new System.Drawing.Size(161, 22);
            this.miAbout.Text = "バージョン情報(&A)...";
            this.miAbout.Click += new System.EventHandler(this.miAbout_Click);
            // 
            // btGuide
            // 
            this.btGuide.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.btGuide.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btGuide.Image = ((System.Drawing.Image)(resources.GetObject("btGuide.Image")));
            this.btGuide.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btGuide.Name = "btGuide";
            this.btGuide.Size = new System.Drawing.Size(23, 22);
            this.btGuide.ToolTipText = "コリャ英和！ナビ";
            this.btGuide.Click += new System.EventHandler(this.btGuide_Click);
            // 
            // webBrowser
            // 
            this.webBrowser.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.webBrowser.Location = new System.Drawing.Point(0, 26);
            this.webBrowser.Margin = new System.Windows.Forms.Padding(4);
            this.webBrowser.MinimumSize = new System.Drawing.Size(30, 27);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.Size = new System.Drawing.Size(538, 327);
            this.webBrowser.TabIndex = 2;
            this.webBrowser.Navigating += new System.Windows.Forms.WebBrowserNavigatingEventHandler(this.webBrowser_Navigating);
            this.webBrowser.DocumentCompleted += new System.Windows.Forms.WebBrowserDocumentCompletedEventHandler(this.webBrowser_DocumentCompleted);
            this.webBrowser.Navigated += new System.Windows.Forms.WebBrowserNavigatedEventHandler(this.webBrowser_Navigated);
            // 
            // tsTranslationSearch
            // 
            this.tsTranslationSearch.AutoSize = false;
            this.tsTranslationSearch.Dock = System.Windows.Forms.DockStyle.None;
            this.tsTranslationSearch.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsTranslationSearch.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btSearchSite,
            this.txSource,
            this.btSearch,
            this.btRevLanguagePair,
            this.btRevTranslateStyle,
            this.lblDummy,
            this.sepTarget,
            this.btNoTranslation});
            this.tsTranslationSearch.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow;
            this.tsTranslationSearch.Location = new System.Drawing.Point(0, 0);
            this.tsTranslationSearch.Name = "tsTranslationSearch";
            this.tsTranslationSearch.Size = new System.Drawing.Size(540, 23);
            this.tsTranslationSearch.Stretch = true;
            this.tsTranslationSearch.TabIndex = 1;
            // 
            // btSearchSite
            // 
            this.btSearchSite.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btSearchSite.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripSeparator4,
            this.miSearchOriginalTerm});
            this.btSearchSite.Image = ((System.Drawing.Image)(resources.GetObject("btSearchSite.Image")));
            this.btSearchSite.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btSearchSite.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btSearchSite.Name = "btSearchSite";
            this.btSearchSite.Size = new System.Drawing.Size(29, 20);
            this.btSearchSite.Text = "検索サイトの選択";
            this.btSearchSite.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.btSearchSite_DropDownItemClicked);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(149, 6);
            // 
            // miSearchOriginalTerm
            // 
            this.miSearchOriginalTerm.CheckOnClick = true;
            this.miSearchOriginalTerm.Name = "miSearchOriginalTerm";
            this.miSearchOriginalTerm.Size = new System.Drawing.Size(152, 22);
            this.miSearchOriginalTerm.Text = "原語のまま検索";
            this.miSearchOriginalTerm.CheckedChanged += new System.EventHandler(this.miSearchOriginalTerm_CheckedChanged);
            // 
            // txSource
            // 
            this.txSource.AutoSize = false;
            this.txSource.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.txSource.Margin = new System.Windows.Forms.Padding(1);
            this.txSource.MaxDropDownItems = 10;
            this.txSource.Name = "txSource";
            this.txSource.Size = new System.Drawing.Size(160, 20);
            this.txSource.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txSource_KeyUp);
            this.txSource.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txSource_KeyDown);
            this.txSource.TextChanged += new System.EventHandler(this.txSource_TextChanged);
            // 
            // btSearch
            // 
            this.btSearch.Image = ((System.Drawing.Image)(resources.GetObject("btSearch.Image")));
            this.btSearch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btSearch.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btSearch.Name = "btSearch";
            this.btSearch.Size = new System.Drawing.Size(49, 20);
            this.btSearch.Text = "検索";
            this.btSearch.ToolTipText = "Web検索";
            this.btSearch.Click += new System.EventHandler(this.btSearch_ButtonClick);
            // 
            // btRevLanguagePair
            // 
            this.btRevLanguagePair.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btRevLanguagePair.Enabled = false;
            this.btRevLanguagePair.Image = ((System.Drawing.Image)(resources.GetObject("btRevLanguagePair.Image")));
            this.btRevLanguagePair.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btRevLanguagePair.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btRevLanguagePair.Name = "btRevLanguagePair";
            this.btRevLanguagePair.Size = new System.Drawing.Size(38, 17);
            this.btRevLanguagePair.Text = "言語";
            this.btRevLanguagePair.ToolTipText = "翻訳方向の選択";
            this.btRevLanguagePair.Visible = false;
            // 
            // btRevTranslateStyle
            // 
            this.btRevTranslateStyle.AutoSize = false;
            this.btRevTranslateStyle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.btRevTranslateStyle.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripSeparator13,
            this.miStyleManager});
            this.btRevTranslateStyle.Enabled = false;
            this.btRevTranslateStyle.Image = ((System.Drawing.Image)(resources.GetObject("btRevTranslateStyle.Image")));
            this.btRevTranslateStyle.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btRevTranslateStyle.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btRevTranslateStyle.Name = "btRevTranslateStyle";
            this.btRevTranslateStyle.Size = new System.Drawing.Size(100, 22);
            this.btRevTranslateStyle.Text = "一般";
            this.btRevTranslateStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btRevTranslateStyle.ToolTipText = "翻訳スタイルの選択";
            this.btRevTranslateStyle.Visible = false;
            // 
            // toolStripSeparator13
            // 
            this.toolStripSeparator13.Name = "toolStripSeparator13";
            this.toolStripSeparator13.Size = new System.Drawing.Size(182, 6);
            // 
            // miStyleManager
            // 
            this.miStyleManager.Name = "miStyleManager";
            this.miStyleManager.Size = new System.Drawing.Size(185, 22);
            this.miStyleManager.Text = "翻訳スタイルの編集(&S)...";
            this.miStyleManager.Click += new System.EventHandler(this.Style_StyleManager_Click);
            // 
            // lblDummy
            // 
            this.lblDummy.Image = ((System.Drawing.Image)(resources.GetObject("lblDummy.Image")));
            this.lblDummy.Name = "lblDummy";
            this.lblDummy.Size = new System.Drawing.Size(16, 16);
            this.lblDummy.Visible = false;
            // 
            // sepTarget
            // 
            this.sepTarget.Name = "sepTarget";
            this.sepTarget.Size = new System.Drawing.Size(6, 23);
            // 
            // btNoTranslation
            // 
            this.btNoTranslation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btNoTranslation.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miNoTranslation});
            this.btNoTranslation.Image = ((System.Drawing.Image)(resources.GetObject("btNoTranslation.Image")));
            this.btNoTranslation.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btNoTranslation.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btNoTranslation.Name = "btNoTranslation";
            this.btNoTranslation.Size = new System.Drawing.Size(38, 17);
            this.btNoTranslation.Text = "言語";
            this.btNoTranslation.ToolTipText = "翻訳方向の選択";
            this.btNoTranslation.Visible = false;
            // 
            // miNoTranslation
            // 
            this.miNoTranslation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.miNoTranslation.Enabled = false;
            this.miNoTranslation.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.miNoTranslation.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.miNoTranslation.Name = "miNoTranslation";
            this.miNoTranslation.Size = new System.Drawing.Size(157, 22);
            this.miNoTranslation.Text = "翻訳しないで検索";
            // 
            // webResultView
            // 
            this.webResultView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webResultView.IsWebBrowserContextMenuEnabled = false;
            this.webResultView.Location = new System.Drawing.Point(0, 0);
            this.webResultView.MinimumSize = new System.Drawing.Size(20, 20);
            this.webResultView.Name = "webResultView";
            this.webResultView.Size = new System.Drawing.Size(272, 266);
            this.webResultView.TabIndex = 0;
            this.webResultView.WebBrowserShortcutsEnabled = false;
            // 
            // guidanceExecutor
            // 
            this.guidanceExecutor.GuidanceData = null;
            // 
            // styleNameWatcher
            // 
            this.styleNameWatcher.RegChangeNotifyFilter = DalleTia.Controls.RegChangeNotifyFilter.Value;
            this.styleNameWatcher.WatchRegistryKey = "HKEY_CURRENT_USER\\Software\\DalleTia_Corp\\KoryaV15\\CommonPreferences\\Translation En" +
    "gine\\Korya2014 E to J Translation Engine 15.5\\Name";
            // 
            // MainForm
            // 
            this.AllowDrop = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ClientSize = new System.Drawing.Size(540, 400);
            this.Controls.Add(this.toolControlContainer);
            this.Font = new System.Drawing.Font("MS UI Gothic", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MinimumSize = new System.Drawing.Size(476, 135);
            this.Name = "MainForm";
            this.Text = "サーチ翻訳";
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.DragDrop += new System.Windows.Forms.DragEventHandler(this.MainForm_DragDrop);
            this.DragEnter += new System.Windows.Forms.DragEventHandler(this.MainForm_DragEnter);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.toolControlContainer.BottomToolStripPanel.ResumeLayout(false);
            this.toolControlContainer.BottomToolStripPanel.PerformLayout();
            this.toolControlContainer.ContentPanel.ResumeLayout(false);
            this.toolControlContainer.ContentPanel.PerformLayout();
            this.toolControlContainer.TopToolStripPanel.ResumeLayout(false);
            this.toolControlContainer.ResumeLayout(false);
            this.toolControlContainer.PerformLayout();
            this.statusStrip.ResumeLayout(false);
            this.statusStrip.PerformLayout();
            this.tsWebBrowser.ResumeLayout(false);
            this.tsWebBrowser.PerformLayout();
            this.tsTranslationSearch.ResumeLayout(false);
            this.tsTranslationSearch.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceSites)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.ToolStripContainer toolControlContainer;
        private System.Windows.Forms.ToolStrip tsTranslationSearch;
        private System.Windows.Forms.WebBrowser webBrowser;
        private System.Windows.Forms.ToolStrip tsWebBrowser;
        private System.Windows.Forms.ToolStripButton btSendBrowser;
        private System.Windows.Forms.WebBrowser webResultView;
        private System.Windows.Forms.ToolStripButton btGoBack;
        private System.Windows.Forms.ToolStripButton btGoForward;
        private System.Windows.Forms.ToolStripButton btStopTranslate;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
        private System.Windows.Forms.ToolStripDropDownButton btLanguagePair;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator10;
        private System.Windows.Forms.ToolStripDropDownButton btRevLanguagePair;
        private System.Windows.Forms.ToolStripDropDownButton btRevTranslateStyle;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator13;
        private System.Windows.Forms.ToolStripMenuItem miStyleManager;
        private System.Windows.Forms.ToolStripComboBox txSource;
        private System.Windows.Forms.ToolStripDropDownButton btTranslateStyle;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem miStyleManager2;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripButton btGuide;
        private System.Windows.Forms.ToolStripSeparator sepTarget;
        private System.Windows.Forms.ToolStripLabel lblDummy;
        private System.Windows.Forms.StatusStrip statusStrip;
        private System.Windows.Forms.BindingSource bindingSourceSites;
        private System.Windows.Forms.ToolStripDropDownButton btSearchSite;
        private System.Windows.Forms.ToolStripButton btSearch;
        private System.Windows.Forms.ToolStripDropDownButton btNoTranslation;
        private System.Windows.Forms.ToolStripMenuItem miNoTranslation;
        private System.Windows.Forms.ToolStripSplitButton btTranslateWeb;
        private System.Windows.Forms.ToolStripMenuItem btTranslatePage;
        private System.Windows.Forms.ToolStripMenuItem btTranslateInterlinear;
        private System.Windows.Forms.ToolStripMenuItem btTranslateHeaderLink;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem miAutoTranslateWeb;
        private System.Windows.Forms.ToolStripStatusLabel lblNotFound;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripMenuItem miSearchOriginalTerm;
        private System.Windows.Forms.ToolStripDropDownButton btHelp;
        private System.Windows.Forms.ToolStripMenuItem miHelp;
        private System.Windows.Forms.ToolStripMenuItem miAbout;
        private Controls.StyleNameWatcher styleNameWatcher;
        private GuidanceExecutor guidanceExecutor;
    }
}
