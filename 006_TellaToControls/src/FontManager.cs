/*
 * Keeps three font lists (installed, theme and recently used) and fills a ComboBox item collection
 * from them. Every Populate overload with a collection ends in the options-view overload, which
 * rebuilds the items in this order: a recently used section, then a theme section, then installed
 * fonts, each opened by a header item that carries a section title. The installed list is filled
 * lazily from the system's font families; each family is tagged with a Panose family type taken
 * from a sample font. All three lists are kept sorted by the items' ToString text, because
 * FontItemList finds duplicates and matches with BinarySearch under that same ordering.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Text;
using System.Windows.Forms;
using TellaTo.Controls;

namespace TellaTo.Controls
{
    /// <summary>
    /// Component that owns the three lists and their section titles; each list holds a category,
    /// which FontItemList.Add copies onto every item it adds.
    /// </summary>
    [ToolboxBitmapAttribute(typeof(ResourceFinder), "TellaTo.Controls.FontComboManagerComponents.FontManager.ico")]
    [CategoryAttribute("TellaTo")]
    [DescriptionAttribute("A FontManager stores lists of installed, theme and recently used fonts")]
    [DefaultPropertyAttribute("InstalledFontsTitle")]
    public class FontManager : Component
    {
        /// <summary>
        /// Only the constructor assigns the three list fields, and the properties expose them
        /// without setters, so callers change list contents but never replace the lists.
        /// </summary>
        private FontItemList recentlyUsedFontItems;

        [CategoryAttribute("Data")]
        [BrowsableAttribute(false)]
        [DescriptionAttribute("List of recently used fonts")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public FontItemList RecentlyUsedFontItems
        {
            get { return recentlyUsedFontItems; }
        }

        private FontItemList themeFontItems;

        [CategoryAttribute("Data")]
        [BrowsableAttribute(false)]
        [DescriptionAttribute("List of theme fonts")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public FontItemList ThemeFontItems
        {
            get { return themeFontItems; }
        }

        private FontItemList installedFontItems;

        [CategoryAttribute("Data")]
        [BrowsableAttribute(false)]
        [DescriptionAttribute("List of installed Windows fonts")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public FontItemList InstalledFontItems
        {
            get { return installedFontItems; }
        }

        /// <summary>
        /// Because the title properties are localizable, designer-stored values can replace the
        /// defaults that the constructor picks.
        /// </summary>
        private string installedFontsTitle;

        [CategoryAttribute("View")]
        [LocalizableAttribute(true)]
        [DescriptionAttribute("Title of installed fonts category")]
        public string InstalledFontsTitle
        {
            get { return installedFontsTitle; }
            set { installedFontsTitle = value; }
        }

        private string themeFontsTitle;

        [CategoryAttribute("View")]
        [DescriptionAttribute("Title of theme fonts category")]
        [LocalizableAttribute(true)]
        public string ThemeFontsTitle
        {
            get { return themeFontsTitle; }
            set { themeFontsTitle = value; }
        }

        private string recentlyUsedFontsTitle;

        [CategoryAttribute("View")]
        [DescriptionAttribute("Title of recently used fonts category")]
        [LocalizableAttribute(true)]
        public string RecentlyUsedFontsTitle
        {
            get { return recentlyUsedFontsTitle; }
            set { recentlyUsedFontsTitle = value; }
        }

        public FontManager()
            : base()
        {
            // Each list is tagged with its category before anything is added, because Add stamps
            // that category onto new items.
            recentlyUsedFontItems = new FontItemList();
            recentlyUsedFontItems.Category = FontCategory.RecentlyUsed;
            themeFontItems = new FontItemList();
            themeFontItems.Category = FontCategory.Theme;
            installedFontItems = new FontItemList();
            installedFontItems.Category = FontCategory.Installed;

            // "nld" is the ISO 639-2 code for Dutch; every other UI culture gets the English
            // titles. The check runs once, at construction.
            if (System.Threading.Thread.CurrentThread.CurrentUICulture.ThreeLetterISOLanguageName == "nld")
            {
                installedFontsTitle = "Alle lettertypes";
                themeFontsTitle = "Thema lettertypes";
                recentlyUsedFontsTitle = "Recent gebruikte lettertypes";
            }
            else
            {
                installedFontsTitle = "All fonts";
                themeFontsTitle = "Theme fonts";
                recentlyUsedFontsTitle = "Recently used fonts";
            }
        }

        /// <summary>
        /// Returns false for a null item. Otherwise the font is hidden when irregular fonts are
        /// excluded and the family lacks a Regular style, or when symbol fonts are excluded and its
        /// Panose family type is pictorial.
        /// </summary>
        protected bool IsFontVisible(FontItem fontItem, bool showIrregularFonts, bool showSymbolFonts)
        {
            if (fontItem != null)
            {
                if (!showIrregularFonts)
                {
                    if (!fontItem.Family.IsStyleAvailable(FontStyle.Regular))
                    {
                        return false;
                    }
                }
                if (!showSymbolFonts)
                {
                    // A pictorial Panose family is what marks a symbol font here.
                    // GetInstalledFonts sets this value for installed items.
                    if (fontItem.TextMetrics.PanoseFamilyType ==
                    PanoseFontFamilyTypes.PAN_FAMILY_PICTORIAL)
                    {
                        return false;
                    }
                }
                return true;
            }
            return false;
        }

        [DescriptionAttribute("Populate FontManager with installed (Windows) fonts")]
        [CategoryAttribute("Actions")]
        public void Populate()
        {
            // Fills only the installed list and leaves the theme and recently used lists as they
            // are.
            GetInstalledFonts();
        }

        [DescriptionAttribute("Populate given FontComboBox items with fonts of all categories")]
        [CategoryAttribute("Actions")]
        public void Populate(ComboBox.ObjectCollection comboBoxItems)
        {
            // Only Contains is called on this array, so the order of its entries has no effect.
            IList<FontCategory> fontCategories = new FontCategory[] { 
                FontCategory.Installed,
                FontCategory.RecentlyUsed,
                FontCategory.Theme 
            };
            Populate(comboBoxItems, fontCategories);
        }

        [DescriptionAttribute("Populate given FontComboBox items with fonts of all given categories")]
        [CategoryAttribute("Actions")]
        public void Populate(ComboBox.ObjectCollection comboBoxItems, IList<FontCategory> fontCategories)
        {
            FontComboOptionsView view = new FontComboOptionsView();
            view.ShowInstalledFonts = fontCategories.Contains(FontCategory.Installed);
            view.ShowRecentlyUsedFonts = fontCategories.Contains(FontCategory.RecentlyUsed);
            view.ShowThemeFonts = fontCategories.Contains(FontCategory.Theme);
            // Both filters are switched on, so no font is hidden by style or by Panose type.
            view.ShowSymbolFonts = true;
            view.ShowIrregularFonts = true;
            Populate(comboBoxItems, view);
        }

        [DescriptionAttribute("Populate given FontComboBox items with fonts of all given categories and view options")]
        [CategoryAttribute("Actions")]
        public void Populate(ComboBox.ObjectCollection comboBoxItems, FontComboOptionsView optionsView)
        {
            int i = 0;

            // With installed fonts shown, everything is cleared and rebuilt. Otherwise only items
            // whose category is not Installed are removed, and the new sections are inserted in
            // front of the kept items.
            if (optionsView.ShowInstalledFonts)
            {
                comboBoxItems.Clear();
            }
            else
            {
                // i advances only when an item is kept, because Remove shifts the next item into
                // slot i. For example, with [Theme, Installed, Theme], the first is removed, index
                // 0 is then checked again, the Installed item is kept, and the last Theme item is
                // removed.
                while (i < comboBoxItems.Count)
                {
                    FontItem item = comboBoxItems[i] as FontItem;
                    if (item.Category != FontCategory.Installed)
                    {
                        comboBoxItems.Remove(item);
                    }
                    else
                    {
                        i += 1;
                    }
                }
            }

            // Insertion restarts at the top, so the recently used section lands first and the
            // theme section follows it.
            i = 0;

            if (optionsView.ShowRecentlyUsedFonts && recentlyUsedFontItems.Count > 0)
            {
                // A header item has a category and a title as its description but no Family. A
                // section gets a header only when its list is non-empty.
                FontItem categoryItem = new FontItem();
                categoryItem.Category = FontCategory.RecentlyUsed;
                categoryItem.Description = recentlyUsedFontsTitle;
                comboBoxItems.Insert(i++, categoryItem);

                foreach (FontItem fontItem in recentlyUsedFontItems)
                {
                    if (IsFontVisible(fontItem, optionsView.ShowIrregularFonts, optionsView.ShowSymbolFonts))
                    {
                        // Copies are inserted rather than the list's own items, so the combo
                        // entries carry the section's category without the stored lists being
                        // changed.
                        FontItem item = new FontItem();
                        item.Family = fontItem.Family;
                        item.Category = FontCategory.RecentlyUsed;
                        // Recently used rows get an empty description, while theme rows below keep
                        // the description stored with the theme font.
                        item.Description = "";
                        comboBoxItems.Insert(i++, item);
                    }
                }

            }

            if (optionsView.ShowThemeFonts && themeFontItems.Count > 0)
            {
                FontItem categoryItem = new FontItem();
                categoryItem.Category = FontCategory.Theme;
                categoryItem.Description = themeFontsTitle;
                comboBoxItems.Insert(i++, categoryItem);

                foreach (FontItem fontItem in themeFontItems)
                {
                    if (IsFontVisible(fontItem, optionsView.ShowIrregularFonts, optionsView.ShowSymbolFonts))
                    {
                        FontItem item = new FontItem();
                        item.Family = fontItem.Family;
                        item.Category = FontCategory.Theme;
                        item.Description = fontItem.Description;
                        comboBoxItems.Insert(i++, item);
                    }
                }
            }

            if (optionsView.ShowInstalledFonts)
            {
                // Reads the installed fonts lazily on first need. Because GetInstalledFonts skips
                // known families, a call here never duplicates entries.
                if (installedFontItems.Count == 0)
                {
                    GetInstalledFonts();
                }

                // The installed header is added only when something already sits above it. For
                // example, with empty recently used and theme lists, the cleared collection stays
                // empty, so installed fonts appear without a header.
                if (comboBoxItems.Count > 0)
                {
                    FontItem categoryItem = new FontItem();
                    categoryItem.Category = FontCategory.Installed;
                    categoryItem.Description = installedFontsTitle;
                    // Installed items are appended with Add, after the inserted sections, in the
                    // sorted order of installedFontItems.
                    comboBoxItems.Add(categoryItem);
                }

                foreach (FontItem fontItem in installedFontItems)
                {
                    if (IsFontVisible(fontItem, optionsView.ShowIrregularFonts, optionsView.ShowSymbolFonts))
                    {
                        FontItem item = new FontItem();
                        item.Family = fontItem.Family;
                        item.Category = FontCategory.Installed;
                        item.Description = "";
                        comboBoxItems.Add(item);
                    }
                }
            }
        }

        /// <summary>
        /// Each installed family is inserted into installedFontItems at its sorted place. Families
        /// that are already listed are skipped, so calling this again adds nothing new.
        /// </summary>
        protected void GetInstalledFonts()
        {
            // Graphics.FromHwnd(IntPtr.Zero) gives a Graphics for the screen, which win32Helper
            // uses to read font data for each family.
            InstalledFontCollection installedFonts = new InstalledFontCollection();

            Graphics graphics = Graphics.FromHwnd(IntPtr.Zero);
            Win32Helper win32Helper = new Win32Helper(graphics);

            foreach (FontFamily family in installedFonts.Families)
            {
                FontItem fontItem = new FontItem();
                fontItem.Family = family;
                fontItem.Category = FontCategory.Installed;
                Font tempFont;

                // A sample font at size 14 is built in the first available style, tried as
                // Regular, then Italic, then Bold. A family with none of these gets no sample and
                // is never added.
                if (fontItem.Family.IsStyleAvailable(FontStyle.Regular))
                {
                    tempFont = new Font(fontItem.Family, 14);
                }
                else
                    if (fontItem.Family.IsStyleAvailable(FontStyle.Italic))
                    {
                        tempFont = new Font(fontItem.Family, 14, FontStyle.Italic);
                    }
                    else
                        if (fontItem.Family.IsStyleAvailable(FontStyle.Bold))
                        {
                            tempFont = new Font(fontItem.Family, 14, FontStyle.Bold);
                        }
                        else
                        {
                            tempFont = null;
                        }

                if (tempFont != null)
                {
                    PanoseFontFamilyTypes panoseFontFamilyType =
                                                    win32Helper.GetPanoseFontFamilyType(tempFont);
                    fontItem.TextMetrics.PanoseFamilyType = panoseFontFamilyType;
                    // BinarySearch returns the bitwise complement of the insertion point when no
                    // match exists. For example, in [Arial, Verdana], searching Tahoma gives ~1 =
                    // -2, and ~(-2) = 1 inserts it between them. A match gives index >= 0, so the
                    // family is skipped.
                    int index = installedFontItems.BinarySearch(fontItem, new FontItemComparer<FontItem>());
                    if (index < 0) installedFontItems.Insert(~index, fontItem);
                }
            }
        }

        /// <summary>
        /// Items of any type are compared by their ToString text, using culture-sensitive string
        /// comparison.
        /// </summary>
        public class FontItemComparer<T> : IComparer<T>
        {
            public int Compare(T x, T y)
            {
                return x.ToString().CompareTo(y.ToString());
            }
        }

        /// <summary>
        /// A List of FontItem that stays sorted by FontItemComparer, which every BinarySearch in
        /// these methods relies on. Items should therefore enter through these Add overloads or
        /// through a sorted insert.
        /// </summary>
        public class FontItemList : List<FontItem>
        {
            private FontCategory fontCategory;
            public FontCategory Category
            {
                get { return fontCategory; }
                set { fontCategory = value; }
            }

            /// <summary>
            /// Looks up a family by name with a probe item. Building a FontFamily from a name that
            /// is not installed throws, and the catch turns that into false.
            /// </summary>
            public bool Exists(string fontName)
            {
                try
                {
                    FontFamily family = new FontFamily(fontName);
                    if (family != null)
                    {
                        FontItem itemToInsert = new FontItem();
                        itemToInsert.Family = family;
                        FontItemComparer<FontItem> fontItemComparer = new FontItemComparer<FontItem>();
                        int index = BinarySearch(itemToInsert, fontItemComparer);
                        if (index >= 0)
                        {
                            return true;
                        }
                        return false;
                    }
                    return false;
                }
                catch
                {
                    return false;
                }
            }

            public bool Add(string fontName)
            {
                return Add(fontName, "");
            }

            /// <summary>
            /// An exception from the FontFamily constructor, such as for an unknown name, is caught
            /// and reported as false instead of being thrown.
            /// </summary>
            public bool Add(string fontName, string description)
            {
                try
                {
                    FontFamily family = new FontFamily(fontName);
                    return Add(family, description);
                }
                catch
                {
                    return false;
                }
            }

            public bool Add(FontFamily fontFamily)
            {
                return Add(fontFamily, "");
            }

            /// <summary>
            /// Returns true for any non-null family, whether it was added now or was already
            /// present, and false only for null. A duplicate is neither added again nor given the
            /// new description.
            /// </summary>
            public bool Add(FontFamily fontFamily, string description)
            {
                if (fontFamily != null)
                {
                    FontItem itemToInsert = new FontItem();
                    itemToInsert.Family = fontFamily;
                    FontItemComparer<FontItem> fontItemComparer = new FontItemComparer<FontItem>();
                    int index = BinarySearch(itemToInsert, fontItemComparer);
                    if (index < 0)
                    {
                        itemToInsert.Category = this.Category;
                        itemToInsert.Description = description;
                        // The new item is appended and the whole list re-sorted, restoring the
                        // order that BinarySearch needs.
                        base.Add(itemToInsert);
                        Sort(fontItemComparer);
                    }
                    return true;
                }
                return false;
            }

            public bool Remove(string fontName)
            {
                // Unlike Add and Exists, this overload does not catch, so an exception from the
                // FontFamily constructor reaches the caller.
                FontFamily family = new FontFamily(fontName);
                return Remove(family);
            }

            /// <summary>
            /// Returns true for any non-null family, even when nothing matched and nothing was
            /// removed. It returns false only for null.
            /// </summary>
            public bool Remove(FontFamily fontFamily)
            {
                if (fontFamily != null)
                {
                    FontItem itemToRemove = new FontItem();
                    itemToRemove.Family = fontFamily;
                    FontItemComparer<FontItem> fontItemComparer = new FontItemComparer<FontItem>();
                    int index = BinarySearch(itemToRemove, fontItemComparer);
                    if (index >= 0)
                    {
                        base.Remove(this[index]);
                    }
                    return true;
                }
                return false;
            }
        }
    }

    public enum FontCategory
    {
        Installed,
        RecentlyUsed,
        Theme
    }

    /// <summary>
    /// Separates drawing and height for category header items from that of ordinary font items.
    /// </summary>
    internal interface IFontItemDrawEngine
    {
        int CategoryHeight { get; }
        void DrawCategory(Control control, FontItem fontItem, DrawItemEventArgs e);
        void DrawItem(Control control, FontItem fontItem, DrawItemEventArgs e);
        int ItemHeight { get; }
    }

    /// <summary>
    /// The numbers follow the Panose family-kind values. IsFontVisible compares against
    /// PAN_FAMILY_PICTORIAL to detect symbol fonts.
    /// </summary>
    public enum PanoseFontFamilyTypes
    {
        PAN_ANY = 0,
        PAN_NO_FIT = 1,
        PAN_FAMILY_TEXT_DISPLAY = 2,
        PAN_FAMILY_SCRIPT = 3,
        PAN_FAMILY_DECORATIVE = 4,
        PAN_FAMILY_PICTORIAL = 5
    }
}
