using System;
using System.Collections.Generic;

namespace DalleTia.SearchTranslator
{
    /// <summary>
    /// 検索サイト
    /// </summary>
    public class SearchSite
    {
        public string Group { get; set; }
        public string Lang { get; set; }
        public string Name { get; set; }
        /// <summary>The search address; the text is appended to it.</summary>
        public string Url { get; set; }
    }

    /// <summary>
    /// 検索サイトの一覧
    /// </summary>
    public class SearchSites : List<SearchSite>
    {
        /// <summary>
        /// Loads the site list, one site a line as "group;language;name;address", and keeps the
        /// sites whose language the suite has installed, Japanese ones included.
        /// </summary>
        public void LoadSites(FILTERLANGUAGESLib.FilterLanguagePairClass filter)
        {
            List<string> languages = new List<string>((string[])filter.GetFilteringLanguages());
            Clear();
            foreach (string line in Properties.Resources.SearchSites.Split(new char[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] fields = line.Split(';');
                if (languages.Contains(fields[1]) || fields[1] == "Japanese")
                {
                    Add(new SearchSite { Group = fields[0], Lang = fields[1], Name = fields[2], Url = fields[3] });
                }
            }
        }
    }
}
