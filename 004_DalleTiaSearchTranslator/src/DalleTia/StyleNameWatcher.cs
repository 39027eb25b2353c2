using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;

namespace DalleTia.Controls
{
    /// <summary>
    /// What a change must touch to be reported.
    /// </summary>
    public enum RegChangeNotifyFilter
    {
        Value = 4,
    }

    /// <summary>
    /// Raises RegistryChanged on the form's thread when a value under the watched key changes.
    /// The key is polled, as Mono has no change notification.
    /// </summary>
    public class StyleNameWatcher : Component
    {
        private Timer fTimer = new Timer();
        private string fLastValues;

        public string WatchRegistryKey { get; set; }
        public RegChangeNotifyFilter RegChangeNotifyFilter { get; set; }

        public event EventHandler RegistryChanged;

        public StyleNameWatcher(IContainer container)
        {
            container.Add(this);
            fTimer.Interval = 500;
            fTimer.Tick += new EventHandler(fTimer_Tick);
        }

        /// <summary>
        /// The values under the key as one string: "name=data" a value, in the order of the names
        /// (Mono rewrites a key in another order on each save).
        /// </summary>
        private string ReadValues()
        {
            string[] path = WatchRegistryKey.Split(new char[] { '\\' }, 2);
            RegistryKey root = (path[0] == "HKEY_LOCAL_MACHINE") ? Registry.LocalMachine : Registry.CurrentUser;
            using (RegistryKey key = root.OpenSubKey(path[1]))
            {
                return (key == null) ? "" : string.Join("\n", key.GetValueNames().OrderBy(n => n, StringComparer.Ordinal).Select(n => n + "=" + key.GetValue(n)).ToArray());
            }
        }

        public void Start(Form form)
        {
            fLastValues = ReadValues();
            fTimer.Start();
        }

        public void Stop()
        {
            fTimer.Stop();
        }

        private void fTimer_Tick(object sender, EventArgs e)
        {
            string values = ReadValues();
            if (values != fLastValues)
            {
                fLastValues = values;
                if (RegistryChanged != null)
                {
                    RegistryChanged(this, EventArgs.Empty);
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                fTimer.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
