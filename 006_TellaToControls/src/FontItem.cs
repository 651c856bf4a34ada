using System;
using System.Drawing;

namespace TellaTo.Controls
{
    /// <summary>
    /// A font family of one category, or a category heading when Family is null.
    /// </summary>
    public class FontItem
    {
        private FontFamily family;
        public FontFamily Family
        {
            get { return family; }
            set { family = value; }
        }

        private FontCategory category;
        public FontCategory Category
        {
            get { return category; }
            set { category = value; }
        }

        private string description;
        public string Description
        {
            get { return description; }
            set { description = value; }
        }

        private TextMetrics textMetrics = new TextMetrics();
        public TextMetrics TextMetrics
        {
            get { return textMetrics; }
        }

        /// <summary>
        /// The family name, by which FontItemComparer sorts and searches; a heading gives its
        /// description.
        /// </summary>
        public override string ToString()
        {
            return family != null ? family.Name : description;
        }
    }

    /// <summary>
    /// The metrics read from the font; only the PANOSE family type is kept.
    /// </summary>
    public class TextMetrics
    {
        private PanoseFontFamilyTypes panoseFamilyType;
        public PanoseFontFamilyTypes PanoseFamilyType
        {
            get { return panoseFamilyType; }
            set { panoseFamilyType = value; }
        }
    }
}
