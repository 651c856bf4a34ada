/*
 * Exercises FontManager through its three font lists and its Populate overloads, checking the
 * results as display strings and categories of FontItem entries. The lists are filled directly or
 * by Populate's own scan of installed fonts. Populate is then pointed at a WinForms ComboBox
 * collection, with either a FontComboOptionsView of flags or an array of FontCategory values.
 * Several expectations need fonts such as the DejaVu families and Standard Symbols PS to be
 * installed on the machine running the tests.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using TellaTo.Controls;
using Xunit;

namespace TellaToControls.Tests
{
    public class FontManagerTests
    {
        /// <summary>
        /// Reads back what Populate wrote as display strings; the cast throws if any entry in the
        /// collection is not a FontItem.
        /// </summary>
        static string[] Names(ComboBox.ObjectCollection items)
        {
            return items.Cast<FontItem>().Select(item => item.ToString()).ToArray();
        }

        /// <summary>
        /// Builds the options view with its five flags in this argument order, so View(false,
        /// false, true, false, true) means installed and irregular fonts only.
        /// </summary>
        static FontComboOptionsView View(bool recent, bool theme, bool installed, bool symbols, bool irregular)
        {
            FontComboOptionsView view = new FontComboOptionsView();
            view.ShowRecentlyUsedFonts = recent;
            view.ShowThemeFonts = theme;
            view.ShowInstalledFonts = installed;
            view.ShowSymbolFonts = symbols;
            view.ShowIrregularFonts = irregular;
            return view;
        }

        [Fact]
        public void FontListAddsSortedOnceAndRemovesByNameOrFamily()
        {
            // ThemeFontItems is used as a plain list here; every entry it takes is tagged with the
            // Theme category.
            FontManager.FontItemList list = new FontManager().ThemeFontItems;
            Assert.True(list.Add("DejaVu Serif", "Headings"));
            Assert.True(list.Add(new FontFamily("DejaVu Sans Mono")));
            Assert.True(list.Add("DejaVu Sans"));
            // Already listed: still true, nothing added.
            Assert.True(list.Add(new FontFamily("DejaVu Serif"), "Other"));
            // Entries land in name order whatever the order of adding: "DejaVu Sans" sorts before
            // "DejaVu Sans Mono", which sorts before "DejaVu Serif".
            Assert.Equal(new[] { "DejaVu Sans", "DejaVu Sans Mono", "DejaVu Serif" }, list.Select(i => i.ToString()));
            Assert.Equal("Headings", list[2].Description);
            Assert.All(list, item => Assert.Equal(FontCategory.Theme, item.Category));
            Assert.True(list.Exists("DejaVu Sans Mono"));

            Assert.True(list.Remove("DejaVu Sans Mono"));
            Assert.False(list.Exists("DejaVu Sans Mono"));
            Assert.True(list.Remove(new FontFamily("DejaVu Serif")));
            // Absent: still true.
            Assert.True(list.Remove(new FontFamily("DejaVu Serif")));
            Assert.Equal(new[] { "DejaVu Sans" }, list.Select(i => i.ToString()));
            // A null family is the case where Add and Remove report false.
            Assert.False(list.Add((FontFamily)null));
            Assert.False(list.Remove((FontFamily)null));
        }

        [Fact]
        public void PopulateFillsComboByCategoryUnderHeadings()
        {
            FontManager manager = new FontManager();
            manager.RecentlyUsedFontItems.Add("DejaVu Serif", "kept out");
            manager.ThemeFontItems.Add("DejaVu Sans", "Body");
            ComboBox combo = new ComboBox();

            // All five flags are on, so no installed font is filtered out and the tail of the
            // combo must match InstalledFontItems exactly.
            manager.Populate(combo.Items, View(true, true, true, true, true));

            FontItem[] items = combo.Items.Cast<FontItem>().ToArray();
            // Each non-empty section is preceded by its title; the installed title is the fifth
            // entry because the recent and theme lists each hold one font.
            Assert.Equal(new[] { manager.RecentlyUsedFontsTitle, "DejaVu Serif", manager.ThemeFontsTitle, "DejaVu Sans",
                manager.InstalledFontsTitle }, items.Take(5).Select(i => i.ToString()));
            Assert.Equal(new[] { FontCategory.RecentlyUsed, FontCategory.RecentlyUsed, FontCategory.Theme, FontCategory.Theme,
                FontCategory.Installed }, items.Take(5).Select(i => i.Category).ToArray());
            // Heading entries carry no family, only the category of the section they head.
            Assert.Null(items[0].Family);
            // The recently used entry shows an empty description even though "kept out" was passed
            // when adding it.
            Assert.Equal("", items[1].Description);
            Assert.Equal("Body", items[3].Description);
            Assert.Equal(manager.InstalledFontItems.Select(i => i.ToString()), items.Skip(5).Select(i => i.ToString()));
            Assert.Contains("DejaVu Sans Mono", Names(combo.Items));
        }

        [Fact]
        public void InstalledFontScanTwiceAddsNoDoubles()
        {
            FontManager manager = new FontManager();
            // Populate with no arguments scans the installed fonts; calling it a second time must
            // not repeat any name.
            manager.Populate();
            string[] names = manager.InstalledFontItems.Select(i => i.ToString()).ToArray();
            manager.Populate();

            Assert.Contains("DejaVu Sans", names);
            Assert.Equal(names.Distinct(), names);
            // The scanned list is kept in current-culture name order.
            Assert.Equal(names.OrderBy(n => n, StringComparer.CurrentCulture), names);
            Assert.Equal(names, manager.InstalledFontItems.Select(i => i.ToString()));
            Assert.All(manager.InstalledFontItems, item => Assert.Equal(FontCategory.Installed, item.Category));
            Assert.True(manager.InstalledFontItems.Exists("DejaVu Serif"));
        }

        [Fact]
        public void SymbolFontsFoundByTheirPanoseAreShownOnlyWhenAskedFor()
        {
            // Standard Symbols PS is pictorial in its OS/2 table, DejaVu Sans is not. The first
            // Populate scans the installed fonts itself, as the example's does.
            FontManager manager = new FontManager();
            ComboBox combo = new ComboBox();

            // With the symbol flag off, the pictorial font is left out while ordinary fonts stay.
            manager.Populate(combo.Items, View(false, false, true, false, true));
            Assert.DoesNotContain("Standard Symbols PS", Names(combo.Items));
            Assert.Contains("DejaVu Sans", Names(combo.Items));

            manager.Populate(combo.Items, View(false, false, true, true, true));
            Assert.Contains("Standard Symbols PS", Names(combo.Items));
            Assert.Contains("DejaVu Sans", Names(combo.Items));
        }

        [Fact]
        public void PopulateWithoutInstalledKeepsThemAndRebuildsTheRestAhead()
        {
            FontManager manager = new FontManager();
            manager.RecentlyUsedFontItems.Add("DejaVu Serif");
            manager.ThemeFontItems.Add("DejaVu Sans");
            ComboBox combo = new ComboBox();
            // With the default categories the combo holds the recent title, DejaVu Serif, the
            // theme title and DejaVu Sans, and the installed entries follow from index 4.
            manager.Populate(combo.Items);
            string[] installed = Names(combo.Items).Skip(4).ToArray();

            manager.ThemeFontItems.Add("DejaVu Sans Mono");
            // Only Theme is asked for: the recently used section disappears and the theme section
            // is rebuilt with the new font. The installed entries already in the combo are kept
            // after it unchanged.
            manager.Populate(combo.Items, new[] { FontCategory.Theme });

            Assert.Equal(new[] { manager.ThemeFontsTitle, "DejaVu Sans", "DejaVu Sans Mono" }.Concat(installed),
                Names(combo.Items));
        }

        [Fact]
        public void HeadingsOnlyOverNonEmptyCategoriesAndNeverOverInstalledAlone()
        {
            ComboBox combo = new ComboBox();
            // A fresh manager has empty recent and theme lists, so the installed fonts appear
            // alone and no entry is a heading (every Family is non-null).
            new FontManager().Populate(combo.Items);
            Assert.All(combo.Items.Cast<FontItem>(), item => Assert.NotNull(item.Family));

            CultureInfo culture = Thread.CurrentThread.CurrentUICulture;
            // Switches the UI culture to Dutch to check that section titles are localized; the
            // finally block restores it so later tests see the original culture.
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("nl-NL");
            try
            {
                FontManager manager = new FontManager();
                manager.ThemeFontItems.Add("DejaVu Sans");
                // The recently used list is empty, so its heading is skipped and the Dutch theme
                // title comes first.
                manager.Populate(combo.Items, new[] { FontCategory.RecentlyUsed, FontCategory.Theme });
                Assert.Equal(new[] { "Thema lettertypes", "DejaVu Sans" }, Names(combo.Items).Take(2));
            }
            finally
            {
                Thread.CurrentThread.CurrentUICulture = culture;
            }
        }
    }
}
