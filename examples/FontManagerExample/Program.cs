using System;
using System.Drawing;
using System.Windows.Forms;
using TellaTo.Controls;

namespace FontManagerExample
{
    /// <summary>
    /// A form with a combo box that a FontManager fills: a recently used font, a theme font, then
    /// the installed fonts, each block under its heading.
    /// </summary>
    static class Program
    {
        [STAThread]
        static void Main()
        {
            FontManager fontManager = new FontManager();
            fontManager.RecentlyUsedFontItems.Add("DejaVu Serif");
            fontManager.ThemeFontItems.Add("DejaVu Sans", "Body");

            FontComboOptionsView options = new FontComboOptionsView();
            options.ShowRecentlyUsedFonts = true;
            options.ShowThemeFonts = true;
            options.ShowInstalledFonts = true;
            options.ShowIrregularFonts = true;

            ComboBox combo = new ComboBox();
            combo.DropDownStyle = ComboBoxStyle.Simple;
            combo.Dock = DockStyle.Fill;
            fontManager.Populate(combo.Items, options);

            Form form = new Form();
            form.Text = "FontManager";
            form.ClientSize = new Size(320, 240);
            form.Controls.Add(combo);
            Application.Run(form);
        }
    }
}
