using System;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace DalleTia.SearchTranslator
{
    /// <summary>
    /// Web翻訳の形式
    /// </summary>
    public enum WebTranslationType
    {
        Page = 0,
        InterlinearPage = 1,
        HeaderOnly = 2,
    }

    /// <summary>
    /// Has the suite translate the page in the browser and shows the result there.
    /// </summary>
    public class WebTranslatorHelper : IDisposable
    {
        private LVXHELPERLib.XlateHelperClass fXlateHelper = new LVXHELPERLib.XlateHelperClass();
        private string fTranslatedFile = Path.Combine(Path.GetTempPath(), "K15WebTrans-" + Guid.NewGuid() + ".html");

        /// <summary>
        /// The translated page is shown at an address that carries "K15WebTrans|" and ends with
        /// '|' and the original address.
        /// </summary>
        public void TranslatePage(WebBrowser browser, string languagePair, string styleName, WebTranslationType type)
        {
            fXlateHelper.SetEnginePairAndPrefs(languagePair, styleName);
            // Page translates every text, InterlinearPage puts each translation under its original,
            // HeaderOnly translates only the title, headings and links. The text of script and
            // style elements stays as it is.
            string pattern = @"(?i:<(script|style)\b[\s\S]*?</\1\s*>)|" + ((type == WebTranslationType.HeaderOnly) ? @"(<(?:title|h[1-6]|a)\b[^>]*>)([^<]+)" : @"(>)([^<]+)");
            string html = Regex.Replace(browser.DocumentText, pattern, m =>
            {
                string original = m.Groups[3].Value;
                if (m.Groups[1].Success || original.Trim().Length == 0)
                {
                    return m.Value;
                }
                string translation = fXlateHelper.SyncTranslate(original);
                return m.Groups[2].Value + ((type == WebTranslationType.InterlinearPage) ? original + "<br>" + translation : translation);
            });
            // The copy's relative links, images and style sheets resolve against the original
            // address, and its byte-order mark tells the browser that it is UTF-8.
            if (!Regex.IsMatch(html, @"<base\b", RegexOptions.IgnoreCase))
            {
                string baseElement = "<base href=\"" + browser.Url.AbsoluteUri + "\">";
                Match head = Regex.Match(html, @"<head\b[^>]*>", RegexOptions.IgnoreCase);
                html = head.Success ? html.Insert(head.Index + head.Length, baseElement) : baseElement + html;
            }
            File.WriteAllText(fTranslatedFile, html, new System.Text.UTF8Encoding(true));
            browser.Navigate(new Uri(fTranslatedFile).AbsoluteUri + "#K15WebTrans|" + browser.Url.AbsoluteUri);
        }

        /// <summary>
        /// Opens the page in Internet Explorer.
        /// </summary>
        public void NavigateInternetExplorer(string address)
        {
            SHDocVw.InternetExplorerClass ie = new SHDocVw.InternetExplorerClass();
            ie.Navigate(address);
            ie.Visible = true;
        }

        public void Dispose()
        {
            File.Delete(fTranslatedFile);
        }
    }

    public delegate int ProcessUrlActionEventHandler(string pwszUrl, int dwAction, out byte pPolicy, int cbPolicy, byte pContext, int cbContext, int dwFlags, int dwReserved);

    /// <summary>
    /// Puts the program's answer to the browser's URL-action questions. Mono's WebBrowser has no
    /// ActiveX side: the attached browser asks through ProcessUrlActionQuery.
    /// </summary>
    public class InternetSecurityManagerHelper
    {
        public const int INET_E_DEFAULT_ACTION = -2146697199;

        private WebBrowser fBrowser;

        public event ProcessUrlActionEventHandler ProcessUrlAction;

        public void Attach(WebBrowser browser)
        {
            fBrowser = browser;
        }

        /// <summary>
        /// A URL-action question of the attached browser: the ProcessUrlAction event answers it,
        /// and without a handler the default security manager decides.
        /// </summary>
        public int ProcessUrlActionQuery(string url, int action, out byte policy)
        {
            policy = 0;
            if (fBrowser == null || ProcessUrlAction == null)
            {
                return INET_E_DEFAULT_ACTION;
            }
            return ProcessUrlAction(url, action, out policy, 1, 0, 0, 0, 0);
        }
    }
}
