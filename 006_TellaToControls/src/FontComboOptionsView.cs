/*
 * Holds five independent on/off switches, each a plain property over its own field with no checks
 * and no change notice. No field has an initializer and the class has no constructor, so a new
 * instance has every switch false. A caller must turn on each switch it wants before the options
 * are used, and setting one switch never changes another.
 */
using System;

namespace TellaTo.Controls
{
    /// <summary>
    /// Which categories and which kinds of fonts FontManager.Populate puts in a combo box.
    /// </summary>
    public class FontComboOptionsView
    {
        private bool showInstalledFonts;
        public bool ShowInstalledFonts
        {
            get { return showInstalledFonts; }
            set { showInstalledFonts = value; }
        }

        private bool showRecentlyUsedFonts;
        public bool ShowRecentlyUsedFonts
        {
            get { return showRecentlyUsedFonts; }
            set { showRecentlyUsedFonts = value; }
        }

        private bool showThemeFonts;
        public bool ShowThemeFonts
        {
            get { return showThemeFonts; }
            set { showThemeFonts = value; }
        }

        private bool showSymbolFonts;
        public bool ShowSymbolFonts
        {
            get { return showSymbolFonts; }
            set { showSymbolFonts = value; }
        }

        private bool showIrregularFonts;
        public bool ShowIrregularFonts
        {
            get { return showIrregularFonts; }
            set { showIrregularFonts = value; }
        }
    }
}
