// Stand-in for Outlook 2007 as the add-in's host: it loads ThisAddIn as Outlook does, and lets a
// person drive the toolbar and the ribbon with typed commands. The folder's items and the open
// item's text come from the file named on the command line.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Outlook;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using Word = Microsoft.Office.Interop.Word;

/// <summary>
/// Reads a tab-separated file into a folder of items and an optional open Word document, then loads
/// the add-in through its initialization calls and fetches its ribbon XML. Ribbon callbacks are
/// looked up by attribute name in that XML and invoked by reflection on the ribbon object. Typed
/// commands select items, click or choose toolbar controls, select text or fire ribbon actions, and
/// each prints the state it affects. On quit or end of input the explorer is closed before the
/// add-in's OnShutdown runs, and the command bars left are counted.
/// </summary>
class RibbonControl : IRibbonControl
{
    public string Id { get; set; }
}

class Host : IRuntimeServiceProvider, IHostItemProvider, IRibbonUI
{
    const string Usage = "commands: select N.. | click TAG | choose TAG N | select-text START END | ribbon ID [N] | toolbar | items | text | quit";

    Application application = new Application();
    List<ItemClass> folder = new List<ItemClass>();
    Word.Document document;
    Outlook2007AddIn.ThisAddIn addin;
    object ribbon;
    XDocument ribbonXml;

    public object GetService(Type serviceType) { return serviceType == typeof(IHostItemProvider) ? this : null; }

    public void GetHostObject(string primaryType, string primaryCookie, out object hostObject) { hostObject = application; }

    /// <summary>
    /// Only prints the id; Office would call the control's get callbacks again, which here happens
    /// only when PrintRibbon runs.
    /// </summary>
    public void InvalidateControl(string ControlID) { Console.WriteLine("ribbon: invalidated " + ControlID); }

    static string Unescape(string text, string lineBreak) { return text.Replace("\\n", lineBreak).Replace("\\v", "\v"); }

    /// <summary>Lines "class TAB subject TAB body" for the folder's items, "open TAB text" for the open item.</summary>
    void ReadFile(string file)
    {
        foreach (string[] f in File.ReadAllLines(file).Select(l => l.Split('\t')).Where(f => f.Length > 1))
        {
            if (f[0] == "open")
                document = new Word.Document(Unescape(f[1], "\r"), "Arial", 10);
            else
                folder.Add(new ItemClass(folder, (OlObjectClass)Enum.Parse(typeof(OlObjectClass), "ol" + f[0], true), f[1], Unescape(f.Length > 2 ? f[2] : "", "\r\n")));
        }
        application.Explorers.Add(folder);
        if (document != null) application.Inspectors.Add(document);
    }

    void Load()
    {
        addin = new Outlook2007AddIn.ThisAddIn(this);
        addin.Initialize();
        ribbon = ((Microsoft.Office.Tools.AddIn)addin).RequestService(typeof(IRibbonExtensibility).GUID);
        addin.FinishInitialization();
        addin.InitializeDataBindings();
        ribbonXml = XDocument.Parse(((IRibbonExtensibility)ribbon).GetCustomUI("Microsoft.Outlook.Mail.Read"));
        Callback(ribbonXml.Root, "onLoad", this);
    }

    object Callback(XElement element, string callback, params object[] args)
    {
        string method = (string)element.Attribute(callback);
        return method == null ? null : ribbon.GetType().GetMethod(method).Invoke(ribbon, args);
    }

    IEnumerable<CommandBarControl> Toolbar
    {
        get { return application.ActiveExplorer().CommandBars.Cast<CommandBar>().SelectMany(b => b.Controls.Cast<CommandBarControl>()); }
    }

    void PrintToolbar()
    {
        foreach (CommandBarControl c in Toolbar)
        {
            var combo = c as CommandBarComboBox;
            string entries = combo == null ? "" : " [" + string.Join(", ", Enumerable.Range(1, combo.ListCount).Select(i => (i == combo.ListIndex ? "*" : "") + combo.get_List(i))) + "]";
            Console.WriteLine("toolbar: " + c.Tag + " " + c.Caption + (c.Enabled ? "" : " (disabled)") + (c.Visible ? "" : " (hidden)") + entries);
        }
    }

    void PrintItems()
    {
        for (int i = 0; i < folder.Count; i++)
        {
            ItemClass item = folder[i];
            Console.WriteLine("item " + (i + 1) + ": " + item.Class + " | " + item.Subject + " | " + item.Body.Replace("\r\n", "\\n") + (item.Saved ? " (saved)" : "") + (item.Displayed ? " (shown)" : ""));
        }
    }

    void PrintRibbon()
    {
        foreach (XElement e in ribbonXml.Descendants().Where(e => e.Attribute("id") != null && e.Name.LocalName != "tab" && e.Name.LocalName != "group"))
        {
            var control = new RibbonControl { Id = (string)e.Attribute("id") };
            object enabled = Callback(e, "getEnabled", control);
            string line = "ribbon: " + control.Id + (enabled is bool && !(bool)enabled ? " (disabled)" : "");
            object count = Callback(e, "getItemCount", control);
            if (count != null)
            {
                int selected = (int)Callback(e, "getSelectedItemIndex", control);
                line += " [" + string.Join(", ", Enumerable.Range(0, (int)count).Select(i => (i == selected ? "*" : "") + Callback(e, "getItemLabel", control, i))) + "]";
            }
            Console.WriteLine(line);
        }
    }

    void Run(TextReader input)
    {
        Console.WriteLine(Usage);
        PrintToolbar();
        PrintRibbon();
        string line;
        while ((line = input.ReadLine()) != null && line != "quit")
        {
            string[] w = line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (w.Length == 0) continue;
            try
            {
                Do(w);
            }
            catch (System.Exception ex)
            {
                Console.WriteLine("error: " + ex.Message);
            }
        }
        CommandBars bars = application.ActiveExplorer().CommandBars;
        ((_Explorer)application.ActiveExplorer()).Close();
        addin.OnShutdown();
        Console.WriteLine("shut down; command bars left: " + bars.Cast<CommandBar>().Count());
    }

    void Do(string[] w)
    {
        switch (w[0])
        {
            case "select":
                application.ActiveExplorer().Selection.Select(w.Skip(1).Select(n => (object)folder[int.Parse(n) - 1]));
                break;
            case "click":
                Toolbar.First(c => c.Tag == w[1]).Execute();
                PrintItems();
                break;
            case "choose":
                var combo = (CommandBarComboBox)Toolbar.First(c => c.Tag == w[1]);
                combo.ListIndex = int.Parse(w[2]);
                combo.Execute();
                PrintToolbar();
                break;
            case "select-text":
                document.Range(int.Parse(w[1]), int.Parse(w[2])).Select();
                Console.WriteLine("selected: " + document.Application.Selection.Text);
                break;
            case "ribbon":
                XElement e = ribbonXml.Descendants().First(x => (string)x.Attribute("id") == w[1]);
                var control = new RibbonControl { Id = w[1] };
                if (w.Length > 2)
                {
                    int index = int.Parse(w[2]);
                    Callback(e, "onAction", control, Callback(e, "getItemID", control, index), index);
                    PrintRibbon();
                }
                else
                {
                    Callback(e, "onAction", control);
                    Console.WriteLine("text: " + document.FormattedText.Replace("\r", "\\n").Replace("\v", "\\v"));
                }
                break;
            case "toolbar": PrintToolbar(); break;
            case "items": PrintItems(); break;
            case "text": Console.WriteLine("text: " + document.FormattedText.Replace("\r", "\\n").Replace("\v", "\\v")); break;
            default: Console.WriteLine(Usage); break;
        }
    }

    [STAThread]
    static void Main(string[] args)
    {
        var host = new Host();
        host.ReadFile(args[0]);
        host.Load();
        host.Run(Console.In);
    }
}
