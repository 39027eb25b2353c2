using System.Drawing;
using System.Windows.Forms;

namespace DalleTia.StringUtils
{
    public static class StrUtil
    {
        /// <summary>
        /// Shortens the text with "..." until it fits the width in pixels.
        /// </summary>
        public static string MakeUIString(Control control, string text, Font font, int width)
        {
            if (TextRenderer.MeasureText(text, font).Width <= width)
            {
                return text;
            }
            for (int length = text.Length - 1; length > 0; length--)
            {
                string shortened = text.Substring(0, length) + "...";
                if (TextRenderer.MeasureText(shortened, font).Width <= width)
                {
                    return shortened;
                }
            }
            return "...";
        }

        /// <summary>
        /// Replaces each of the characters in the combo's text with the replacement.
        /// </summary>
        public static void FormatToolStripComboBoxString(ToolStripComboBox combo, char[] chars, string replacement)
        {
            string text = combo.Text;
            foreach (char c in chars)
            {
                text = text.Replace(c.ToString(), replacement);
            }
            if (text != combo.Text)
            {
                combo.Text = text;
            }
        }
    }
}
