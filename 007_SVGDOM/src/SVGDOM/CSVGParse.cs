/*
 * Offers two static parsing helpers for attribute text: one turns a time value into seconds, and
 * one splits a list of values on common separators into a StringCollection.
 */
using System;
using System.Collections.Specialized;
using System.Globalization;

namespace SVGDOM
{
    class CSVGParse
    {
        public CSVGParse()
        {
        }

        /// <summary>
        /// Only the part before the first ';' is used. Empty or blank input gives 0, a trailing
        /// "ms" divides by 1000, a trailing "s" is read as seconds, "media" gives -1, and anything
        /// else goes to the clock parser. Examples: "500ms;2s" gives 0.5, "3s" gives 3. The "ms"
        /// test must come before "s", since "500ms" also ends in "s".
        /// </summary>
        public static float ExtractTimeValues(string valueAsString)
        {
            valueAsString = valueAsString.Trim();
            if (valueAsString.Length == 0)
                return 0f;

            valueAsString = valueAsString.Split(new char[] { ';' })[0];
            if (valueAsString.EndsWith("ms"))
            {
                string temp = valueAsString.Replace("ms", "");
                temp.Trim();
                return Convert.ToSingle(temp, CultureInfo.InvariantCulture) / 1000;
            }
            else if (valueAsString.EndsWith("s"))
            {
                string x = valueAsString.Replace("s", "");
                x.Trim();
                return Convert.ToSingle(x, CultureInfo.InvariantCulture);
            }
            else if (valueAsString.EndsWith("media"))
                return -1;
            else
            {
                // CSVGClockValue reads the rest: plain seconds, the "min" and "h" metrics, and full
                // or partial clock values.
                CSVGClockValue clockValue = new CSVGClockValue();
                clockValue.valueAsString = valueAsString;
                return clockValue.value;
            }
        }

        /// <summary>
        /// Commas, semicolons and line breaks become spaces before splitting, and empty pieces from
        /// repeated separators are dropped. Example: "0, 0;10\n20" gives "0", "0", "10", "20".
        /// Empty input gives an empty collection.
        /// </summary>
        public static StringCollection StringListFromString(string Strings)
        {
            string clean = Strings.Replace(',', ' ').Replace(';', ' ').Replace('\r', ' ').Replace('\n', ' ');

            string[] parts = clean.Split(new char[] { ' ' });
            StringCollection rtn = new StringCollection();
            foreach (string s in parts)
            {
                if (s.Length > 0)
                    rtn.Add(s.Trim());
            }
            return rtn;
        }
    }
}
