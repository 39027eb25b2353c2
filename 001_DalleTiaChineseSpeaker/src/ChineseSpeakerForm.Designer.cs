namespace DalleTia.ChineseSpeaker
{
    partial class ChineseSpeakerForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChineseSpeakerForm));
            this.toolStripContainer = new System.Windows.Forms.ToolStripContainer();
            this.button1 = new System.Windows.Forms.Button();
            this.btStopSpeech = new System.Windows.Forms.Button();
            this.btSetting = new System.Windows.Forms.Button();
            this.tbChinese = new System.Windows.Forms.TextBox();
            this.tmSpeech = new System.Windows.Forms.Timer(this.components);
            this.toolStripContainer.ContentPanel.SuspendLayout();
            this.toolStripContainer.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStripContainer
            // 
            this.toolStripContainer.BottomToolStripPanelVisible = false;
            // 
            // toolStripContainer.ContentPanel
            // 
            this.toolStripContainer.ContentPanel.AutoScroll = true;
            this.toolStripContainer.ContentPanel.Controls.Add(this.button1);
            this.toolStripContainer.ContentPanel.Controls.Add(this.btStopSpeech);
            this.toolStripContainer.ContentPanel.Controls.Add(this.btSetting);
            this.toolStripContainer.ContentPanel.Controls.Add(this.tbChinese);
            this.toolStripContainer.ContentPanel.Size = new System.Drawing.Size(294, 122);
            this.toolStripContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.toolStripContainer.LeftToolStripPanelVisible = false;
            this.toolStripContainer.Location = new System.Drawing.Point(0, 0);
            this.toolStripContainer.Name = "toolStripContainer";
            this.toolStripContainer.RightToolStripPanelVisible = false;
            this.toolStripContainer.Size = new System.Drawing.Size(294, 122);
            this.toolStripContainer.TabIndex = 0;
            this.toolStripContainer.Text = "toolStripContainer1";
            this.toolStripContainer.TopToolStripPanelVisible = false;
            // 
            // button1
            // 
            this.button1.Enabled = false;
            this.button1.ForeColor = System.Drawing.SystemColors.ActiveCaptionText;
            this.button1.Location = new System.Drawing.Point(55, 95);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(64, 23);
            this.button1.TabIndex = 4;
            this.button1.Text = "button1";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Visible = false;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // btStopSpeech
            // 
            this.btStopSpeech.BackColor = System.Drawing.Color.Transparent;
            this.btStopSpeech.Image = ((System.Drawing.Image)(resources.GetObject("btStopSpeech.Image")));
            this.btStopSpeech.Location = new System.Drawing.Point(217, 95);
            this.btStopSpeech.Name = "btStopSpeech";
            this.btStopSpeech.Size = new System.Drawing.Size(72, 23);
            this.btStopSpeech.TabIndex = 3;
            this.btStopSpeech.Text = "中止";
            this.btStopSpeech.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btStopSpeech.UseVisualStyleBackColor = false;
            this.btStopSpeech.Click += new System.EventHandler(this.btStopSpeech_Click);
            // 
            // btSetting
            // 
            this.btSetting.Location = new System.Drawing.Point(139, 95);
            this.btSetting.Name = "btSetting";
            this.btSetting.Size = new System.Drawing.Size(72, 23);
            this.btSetting.TabIndex = 2;
            this.btSetting.Text = "設定";
            this.btSetting.UseVisualStyleBackColor = true;
            this.btSetting.Click += new System.EventHandler(this.btSetting_Click);
            // 
            // tbChinese
            // 
            this.tbChinese.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.tbChinese.Font = new System.Drawing.Font("MS UI Gothic", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.tbChinese.Location = new System.Drawing.Point(3, 4);
            this.tbChinese.Multiline = true;
            this.tbChinese.Name = "tbChinese";
            this.tbChinese.ReadOnly = true;
            this.tbChinese.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.tbChinese.Size = new System.Drawing.Size(288, 89);
            this.tbChinese.TabIndex = 0;
            // 
            // tmSpeech
            // 
            this.tmSpeech.Interval = 300;
            this.tmSpeech.Tick += new System.EventHandler(this.tmSpeech_Tick);
            // 
            // ChineseSpeakerForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(294, 122);
            this.Controls.Add(this.toolStripContainer);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(1024, 988);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(300, 150);
            this.Name = "ChineseSpeakerForm";
            this.Text = "読み上げ";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ChineseSpeakerForm_FormClosing);
            this.Load += new System.EventHandler(this.ChineseSpeakerForm_Load);
            this.Resize += new System.EventHandler(this.ChineseSpeakerForm_Resize);
            this.toolStripContainer.ContentPanel.ResumeLayout(false);
            this.toolStripContainer.ContentPanel.PerformLayout();
            this.toolStripContainer.ResumeLayout(false);
            this.toolStripContainer.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.ToolStripContainer toolStripContainer;
        private System.Windows.Forms.Button btStopSpeech;
        private System.Windows.Forms.Button btSetting;
        private System.Windows.Forms.TextBox tbChinese;
        private System.Windows.Forms.Timer tmSpeech;
        private System.Windows.Forms.Button button1;
    }
}
