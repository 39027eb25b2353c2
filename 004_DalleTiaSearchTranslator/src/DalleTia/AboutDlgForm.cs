using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace DalleTia.AboutDialog
{
    /// <summary>
    /// バージョン情報: the program's name, version and copyright from the assembly.
    /// </summary>
    public class AboutDlgForm : Form
    {
        public AboutDlgForm(string product, Image logo, Assembly assembly)
        {
            AssemblyName name = assembly.GetName();
            object[] copyright = assembly.GetCustomAttributes(typeof(AssemblyCopyrightAttribute), false);
            Text = "バージョン情報";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(320, 120);
            Label info = new Label();
            info.SetBounds(12, 12, 296, 64);
            info.Text = product + "\n" + name.Name + " " + name.Version + "\n" +
                ((copyright.Length > 0) ? ((AssemblyCopyrightAttribute)copyright[0]).Copyright : "");
            Button ok = new Button();
            ok.SetBounds(233, 85, 75, 23);
            ok.Text = "OK";
            // When the form is shown with ShowDialog, clicking this button closes it and
            // ShowDialog returns OK.
            ok.DialogResult = DialogResult.OK;
            Controls.Add(info);
            Controls.Add(ok);
            AcceptButton = ok;
        }
    }
}
