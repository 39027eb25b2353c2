// Stand-in for Outlook's and Word's object models (Microsoft.Office.Interop.Outlook and
// Microsoft.Office.Interop.Word): the host program. Called members only. The Word document holds
// the open item's text with a font name and size a character; ranges follow the edits before them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>
    /// Holds the Outlook side in plain lists indexed from one: explorers over a folder list, each
    /// explorer's selection, and inspectors that each hold a Word document. The Word document is a
    /// list of characters, each with its own font name and size. Every Range registers a weak
    /// reference with its document, so Replace can shift each live range by the edit's change in
    /// length, and a position inside the replaced span moves to the span's start.
    /// </summary>
    public enum OlObjectClass { olAppointment = 26, olContact = 40, olJournal = 42, olMail = 43, olNote = 44, olPost = 45, olTask = 48 }

    public class Application
    {
        public Application()
        {
            Explorers = new Explorers();
            Inspectors = new Inspectors();
        }

        public Explorers Explorers { get; private set; }
        public Inspectors Inspectors { get; private set; }

        /// <summary>
        /// Returns the first explorer added, whereas Outlook's ActiveExplorer returns the one on
        /// top.
        /// </summary>
        public Explorer ActiveExplorer() { return Explorers.Count > 0 ? Explorers[1] : null; }
        /// <summary>The message window on top: the one opened last.</summary>
        public Inspector ActiveInspector() { return Inspectors.Count > 0 ? Inspectors[Inspectors.Count] : null; }
    }

    public class Explorers
    {
        internal List<Explorer> fExplorers = new List<Explorer>();

        public int Count { get { return fExplorers.Count; } }
        public Explorer this[int Index] { get { return fExplorers[Index - 1]; } }

        public Explorer Add(List<ItemClass> folder)
        {
            Explorer explorer = new ExplorerClass(this, folder);
            fExplorers.Add(explorer);
            return explorer;
        }
    }

    public interface _Explorer
    {
        void Close();
    }

    public delegate void ExplorerEvents_10_CloseEventHandler();

    public interface ExplorerEvents_10_Event
    {
        event ExplorerEvents_10_CloseEventHandler Close;
    }

    public interface Explorer : ExplorerEvents_10_Event
    {
        Selection Selection { get; }
        Core.CommandBars CommandBars { get; }
    }

    public class ExplorerClass : Explorer, _Explorer
    {
        private Explorers fExplorers;

        internal ExplorerClass(Explorers explorers, List<ItemClass> folder)
        {
            fExplorers = explorers;
            Folder = folder;
            Selection = new Selection();
            CommandBars = new Core.CommandBars();
        }

        /// <summary>The items of the folder that the explorer shows.</summary>
        public List<ItemClass> Folder { get; private set; }
        public Selection Selection { get; private set; }
        public Core.CommandBars CommandBars { get; private set; }

        public event ExplorerEvents_10_CloseEventHandler Close;

        void _Explorer.Close()
        {
            if (Close != null) Close();
            fExplorers.fExplorers.Remove(this);
        }
    }

    public class Selection : IEnumerable
    {
        internal List<object> fItems = new List<object>();

        public int Count { get { return fItems.Count; } }
        public object Item(object Index) { return fItems[Convert.ToInt32(Index) - 1]; }

        public void Select(IEnumerable<object> items)
        {
            fItems = items.ToList();
        }

        public IEnumerator GetEnumerator() { return fItems.GetEnumerator(); }
    }

    /// <summary>An item of a folder: mail, appointment, contact, task, note, post or journal entry.</summary>
    public class ItemClass
    {
        private string fSubject;

        public ItemClass(List<ItemClass> folder, OlObjectClass itemClass, string subject, string body)
        {
            Folder = folder;
            Class = itemClass;
            fSubject = subject;
            Body = body;
        }

        public List<ItemClass> Folder { get; private set; }
        public OlObjectClass Class { get; private set; }
        public string Body { get; set; }
        public bool Saved { get; private set; }
        public bool Displayed { get; private set; }

        /// <summary>A note's subject is the first line of its body and cannot be set.</summary>
        public string Subject
        {
            get { return Class == OlObjectClass.olNote ? Body.Split('\r', '\n')[0] : fSubject; }
            set
            {
                if (Class == OlObjectClass.olNote) throw new InvalidOperationException("A note's subject cannot be set.");
                fSubject = value;
            }
        }

        /// <summary>A copy in the same folder.</summary>
        public object Copy()
        {
            ItemClass copy = new ItemClass(Folder, Class, fSubject, Body);
            Folder.Add(copy);
            return copy;
        }

        /// <summary>
        /// Save and Display only set flags; Outlook's Display opens the item in a new inspector,
        /// which this stub does not add to Inspectors.
        /// </summary>
        public void Save() { Saved = true; }
        public void Display() { Displayed = true; }
    }

    public class Inspectors
    {
        internal List<Inspector> fInspectors = new List<Inspector>();

        public int Count { get { return fInspectors.Count; } }
        public Inspector this[object Index] { get { return fInspectors[Convert.ToInt32(Index) - 1]; } }

        /// <summary>
        /// Takes a Word document, where Outlook's Inspectors.Add takes an item to open.
        /// </summary>
        public Inspector Add(Word.Document document)
        {
            Inspector inspector = new Inspector { WordEditor = document };
            fInspectors.Add(inspector);
            return inspector;
        }
    }

    public class Inspector
    {
        /// <summary>The open item's Word document.</summary>
        public object WordEditor { get; internal set; }
    }
}

namespace Microsoft.Office.Interop.Word
{
    public enum WdCollapseDirection { wdCollapseEnd = 0, wdCollapseStart = 1 }
    public enum WdSelectionType { wdSelectionIP = 1, wdSelectionNormal = 2 }
    public enum WdUnits { wdCharacter = 1 }
    public enum WdProtectionType { wdNoProtection = -1 }

    public class Application
    {
        internal Application(Document document)
        {
            ActiveDocument = document;
        }

        public Document ActiveDocument { get; private set; }
        public Selection Selection { get { return ActiveDocument.fSelection; } }
    }

    /// <summary>A character of the document with its font.</summary>
    internal class Character
    {
        public char Text;
        public string FontName;
        public float FontSize;
    }

    public class Document
    {
        internal List<Character> fChars = new List<Character>();
        internal List<WeakReference> fRanges = new List<WeakReference>();
        internal Selection fSelection;

        public Document(string text, string fontName, float fontSize)
        {
            fChars.AddRange(text.Select(c => new Character { Text = c, FontName = fontName, FontSize = fontSize }));
            Application = new Application(this);
            fSelection = new Selection(this);
        }

        public Application Application { get; private set; }
        public WdProtectionType ProtectionType { get { return WdProtectionType.wdNoProtection; } }

        public string Text { get { return new string(fChars.Select(c => c.Text).ToArray()); } }

        /// <summary>The document's text with a "[font size]" mark wherever the font changes.</summary>
        public string FormattedText
        {
            get
            {
                var text = new StringBuilder();
                string font = null;
                foreach (Character c in fChars)
                {
                    string thisFont = "[" + c.FontName + " " + c.FontSize + "]";
                    if (thisFont != font) text.Append(thisFont);
                    font = thisFont;
                    text.Append(c.Text);
                }
                return text.ToString();
            }
        }

        public Range Range(int Start, int End) { return new Range(this, Start, End); }

        /// <summary>Replaces the characters from start to end; every range follows the edit.</summary>
        internal void Replace(int start, int end, string text, string fontName, float fontSize)
        {
            fChars.RemoveRange(start, end - start);
            fChars.InsertRange(start, text.Select(c => new Character { Text = c, FontName = fontName, FontSize = fontSize }));
            int delta = text.Length - (end - start);
            Func<int, int> follow = p => p >= end ? p + delta : p > start ? start : p;
            foreach (Range range in fRanges.Select(r => r.Target).OfType<Range>())
            {
                range.fStart = follow(range.fStart);
                range.fEnd = follow(range.fEnd);
            }
        }
    }

    public class Range
    {
        internal Document fDocument;
        internal int fStart;
        internal int fEnd;

        internal Range(Document document, int start, int end)
        {
            fDocument = document;
            fStart = start;
            fEnd = end;
            document.fRanges.Add(new WeakReference(this));
        }

        public int Start { get { return fStart; } set { fStart = value; } }
        public int End { get { return fEnd; } set { fEnd = value; } }
        public string Text { get { return fDocument.Text.Substring(fStart, fEnd - fStart); } }
        public Font Font { get { return new Font(this); } }

        public Characters Characters { get { return new Characters(this); } }

        /// <summary>
        /// Unit is ignored and Count is in characters; Start stops at End, whereas Word moves End
        /// along when Start passes it, and Word's MoveStart also returns how far it moved.
        /// </summary>
        public void MoveStart(WdUnits Unit, int Count)
        {
            fStart = Math.Min(fStart + Count, fEnd);
        }

        public void Collapse(object Direction = null)
        {
            if (Direction != null && (WdCollapseDirection)Direction == WdCollapseDirection.wdCollapseEnd) fStart = fEnd;
            else fEnd = fStart;
        }

        public void Select()
        {
            fDocument.fSelection.fStart = fStart;
            fDocument.fSelection.fEnd = fEnd;
        }
    }

    public class Selection : Range
    {
        internal string fTypingFont;
        internal float fTypingSize;

        internal Selection(Document document) : base(document, 0, 0)
        {
        }

        public Range Range { get { return new Range(fDocument, fStart, fEnd); } }

        public WdSelectionType Type { get { return fStart < fEnd ? WdSelectionType.wdSelectionNormal : WdSelectionType.wdSelectionIP; } }

        /// <summary>Replaces the selection with the text in the selection's font, and collapses after it.</summary>
        public void TypeText(string Text)
        {
            Font font = Font;
            int start = fStart;
            fDocument.Replace(fStart, fEnd, Text, font.Name, font.Size);
            fStart = fEnd = start + Text.Length;
        }
    }

    public class Characters : IEnumerable
    {
        private Range fRange;

        internal Characters(Range range) { fRange = range; }

        public int Count { get { return fRange.End - fRange.Start; } }
        public Range Item(int Index) { return new Range(fRange.fDocument, fRange.Start + Index - 1, fRange.Start + Index); }

        public IEnumerator GetEnumerator()
        {
            for (int i = 1; i <= Count; i++) yield return Item(i);
        }
    }

    /// <summary>
    /// The font of a range: read from its first character; set on all its characters. A collapsed
    /// selection keeps the font set on it for the text typed next.
    /// </summary>
    public class Font
    {
        private Range fRange;

        internal Font(Range range) { fRange = range; }

        private IEnumerable<Character> Chars { get { return fRange.fDocument.fChars.Skip(fRange.Start).Take(fRange.End - fRange.Start); } }

        private Character First
        {
            get
            {
                List<Character> chars = fRange.fDocument.fChars;
                return Chars.FirstOrDefault() ?? (fRange.Start > 0 ? chars[fRange.Start - 1] : chars.FirstOrDefault());
            }
        }

        public string Name
        {
            // Reads the first character only; Word gives an empty name when the range mixes fonts.
            get { Selection s = fRange as Selection; return (s != null && s.fTypingFont != null && s.Start == s.End) ? s.fTypingFont : First.FontName; }
            set
            {
                foreach (Character c in Chars) c.FontName = value;
                if (fRange is Selection) ((Selection)fRange).fTypingFont = value;
            }
        }

        public float Size
        {
            // Reads the first character only; Word gives wdUndefined (9999999) when the range
            // mixes sizes.
            get { Selection s = fRange as Selection; return (s != null && s.fTypingSize > 0 && s.Start == s.End) ? s.fTypingSize : First.FontSize; }
            set
            {
                foreach (Character c in Chars) c.FontSize = value;
                if (fRange is Selection) ((Selection)fRange).fTypingSize = value;
            }
        }
    }
}
