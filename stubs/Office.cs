// Stand-in for Office's command bars and ribbon (Microsoft.Office.Core) and the VSTO runtime
// (Microsoft.Office.Tools, Microsoft.VisualStudio.Tools.Applications.Runtime): the host program
// that loads the add-in. Called members only; a person's action on a control is Execute().
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("OutlookHost")]
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AddInTests")]

namespace Microsoft.Office.Core
{
    public enum MsoControlType { msoControlButton = 1, msoControlDropdown = 3 }
    public enum MsoComboStyle { msoComboNormal = 0, msoComboLabel = 1 }
    public enum MsoButtonStyle { msoButtonIcon = 1 }
    public enum MsoBarPosition { msoBarTop = 1 }

    public class CommandBars : IEnumerable
    {
        private List<CommandBar> fBars = new List<CommandBar>();

        /// <summary>
        /// Position, MenuBar and Temporary are ignored here, and the bar is only added to the list;
        /// Office uses Position to dock the new bar.
        /// </summary>
        public CommandBar Add(object Name = null, object Position = null, object MenuBar = null, object Temporary = null)
        {
            CommandBar bar = new CommandBar(this, (string)Name);
            fBars.Add(bar);
            return bar;
        }

        internal void Remove(CommandBar bar) { fBars.Remove(bar); }

        public IEnumerator GetEnumerator() { return new List<CommandBar>(fBars).GetEnumerator(); }
    }

    public class CommandBar
    {
        private CommandBars fBars;

        internal CommandBar(CommandBars bars, string name)
        {
            fBars = bars;
            Name = name;
            Controls = new CommandBarControls();
        }

        public string Name { get; set; }
        public CommandBarControls Controls { get; private set; }
        public bool Visible { get; set; }
        public int Protection { get; set; }

        public void Delete() { fBars.Remove(this); }
    }

    public class CommandBarControls : IEnumerable
    {
        internal List<CommandBarControl> fControls = new List<CommandBarControl>();

        /// <summary>
        /// Only Type and Parameter are used here: any type but msoControlButton gives a combo box,
        /// and the control always goes last, whereas Office makes the requested kind of control and
        /// inserts it before the control at the Before position.
        /// </summary>
        public CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null)
        {
            CommandBarControl control = ((MsoControlType)Type == MsoControlType.msoControlButton) ? (CommandBarControl)new CommandBarButton() : new CommandBarComboBox();
            control.fOwner = this;
            control.Parameter = (string)Parameter;
            fControls.Add(control);
            return control;
        }

        public int Count { get { return fControls.Count; } }
        public CommandBarControl this[object Index] { get { return fControls[Convert.ToInt32(Index) - 1]; } }

        public IEnumerator GetEnumerator() { return new List<CommandBarControl>(fControls).GetEnumerator(); }
    }

    public abstract class CommandBarControl
    {
        internal CommandBarControls fOwner;

        public string Caption { get; set; }
        public string Tag { get; set; }
        public string Parameter { get; set; }
        public bool BeginGroup { get; set; }
        public int Width { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;

        public void Delete() { fOwner.fControls.Remove(this); }

        /// <summary>What a person's click or choice does; a disabled control does nothing.</summary>
        public abstract void Execute();
    }

    public delegate void _CommandBarComboBoxEvents_ChangeEventHandler(CommandBarComboBox Ctrl);

    public class CommandBarComboBox : CommandBarControl
    {
        private SortedList<int, string> fItems = new SortedList<int, string>();

        public MsoComboStyle Style { get; set; }
        public int DropDownWidth { get; set; }
        /// <summary>1-based; 0 when nothing is chosen. Setting it raises no Change.</summary>
        public int ListIndex { get; set; }
        public int ListCount { get { return fItems.Count; } }

        public event _CommandBarComboBoxEvents_ChangeEventHandler Change;

        public void AddItem(string Text, object Index = null)
        {
            // Here an Index that is already in use throws, because the items are keyed by index in
            // a SortedList; Office inserts the item at that position and moves the later items
            // down.
            fItems.Add(Index == null ? fItems.Count + 1 : Convert.ToInt32(Index), Text);
        }

        public string get_List(int Index) { return fItems[Index]; }

        public void Clear()
        {
            fItems.Clear();
            ListIndex = 0;
        }

        public override void Execute()
        {
            if (Enabled && Change != null) Change(this);
        }
    }

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    public class CommandBarButton : CommandBarControl
    {
        public MsoButtonStyle Style { get; set; }
        public stdole.IPictureDisp Picture { get; set; }

        public event _CommandBarButtonEvents_ClickEventHandler Click;

        public override void Execute()
        {
            // A handler's CancelDefault is discarded here; in Office, setting it to true stops the
            // control's built-in action.
            bool cancelDefault = false;
            if (Enabled && Click != null) Click(this, ref cancelDefault);
        }
    }

    [ComVisible(true), Guid("000C0396-0000-0000-C000-000000000046")]
    public interface IRibbonExtensibility
    {
        string GetCustomUI(string RibbonID);
    }

    public interface IRibbonUI
    {
        void InvalidateControl(string ControlID);
    }

    public interface IRibbonControl
    {
        string Id { get; }
    }
}

namespace Microsoft.VisualStudio.Tools.Applications.Runtime
{
    public interface IStartup
    {
        void Initialize();
        void FinishInitialization();
        void InitializeDataBindings();
    }

    public interface IRuntimeServiceProvider
    {
        object GetService(Type serviceType);
    }

    public interface IHostItemProvider
    {
        void GetHostObject(string primaryType, string primaryCookie, out object hostObject);
    }

    public interface ICachedDataProvider
    {
        bool IsCacheInitialized { get; }
        void FillCachedData(object hostItem);
        void StartCaching(object hostItem, string memberName);
        void StopCaching(object hostItem, string memberName);
        bool IsCached(object hostItem, string memberName);
        bool NeedsFill(object hostItem, string memberName);
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class StartupObjectAttribute : Attribute
    {
        public StartupObjectAttribute(int index) { }
    }
}

namespace Microsoft.Office.Tools
{
    using Microsoft.VisualStudio.Tools.Applications.Runtime;

    public class AddIn
    {
        public AddIn(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeServiceProvider, string primaryCookie, object container, string identifier)
        {
        }

        public event EventHandler Startup;
        public event EventHandler Shutdown;

        /// <summary>The host asks the add-in for a service, such as its ribbon.</summary>
        protected internal virtual object RequestService(Guid serviceGuid) { return null; }

        protected virtual void OnStartup()
        {
            if (Startup != null) Startup(this, EventArgs.Empty);
        }

        public virtual void OnShutdown()
        {
            if (Shutdown != null) Shutdown(this, EventArgs.Empty);
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class CustomTaskPaneCollection : IDisposable
    {
        public CustomTaskPaneCollection(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeServiceProvider, string primaryCookie, object container, string identifier)
        {
        }

        public void BeginInit() { }
        public void EndInit() { }
        public void Dispose() { }
    }
}
