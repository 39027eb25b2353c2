using System;
using System.Windows.Forms;
using LVXHELPERLib;

namespace DalleTia.TSLanguagePairMenu
{
    /// <summary>
    /// The drop-down of the suite's language pairs under their Japanese names.
    /// </summary>
    public class TSLanguagePairMenuClass
    {
        private XlateHelperClass fXlateHelper;
        private ToolStripDropDownItem fButton;
        private string fCurrentLanguagePair = "";

        public TSLanguagePairMenuClass(XlateHelperClass xlateHelper)
        {
            fXlateHelper = xlateHelper;
        }

        /// <summary>
        /// Fills the button's drop-down with the pairs that an engine translates directly, each item
        /// calling the handler, and checks the current pair.
        /// </summary>
        public void SetupPairMenu(ToolStripDropDownItem button, EventHandler click, bool allowCrossEngine, string currentPair)
        {
            fButton = button;
            foreach (string pair in (string[])fXlateHelper.GetAllLanguagePairs(ALLOWCROSSENGINE.SHOW_ONLY_TRUE_EIJI))
            {
                ToolStripMenuItem item = new ToolStripMenuItem(fXlateHelper.GetUILanguagePair(pair, UILANGUAGESHORTCUT.UILANGUAGE_SHORTCUT_FALSE), null, click);
                item.Tag = pair;
                button.DropDownItems.Add(item);
            }
            CurrentLanguagePair = currentPair;
        }

        /// <summary>
        /// Setting it checks that pair's item; "" checks none.
        /// </summary>
        public string CurrentLanguagePair
        {
            get { return fCurrentLanguagePair; }
            set
            {
                fCurrentLanguagePair = value;
                foreach (ToolStripItem item in fButton.DropDownItems)
                {
                    if (item is ToolStripMenuItem && item.Tag is string)
                    {
                        ((ToolStripMenuItem)item).Checked = ((string)item.Tag == value);
                    }
                }
            }
        }

        public void ClearLanguageCheck()
        {
            CurrentLanguagePair = "";
        }

        public string GetClickedLanguagePair(object sender)
        {
            return (string)((ToolStripItem)sender).Tag;
        }
    }
}
