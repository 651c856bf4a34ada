/*
 * Keeps an ordered list of strings for the SVG list interface, backed by an ArrayList. Every
 * indexed method casts its ulong index to int, so an index outside the list makes ArrayList throw
 * ArgumentOutOfRangeException.
 */
namespace SVGDOM {
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;

    using SVGDOM;

    /// <summary>
    /// Represents an SVG list of strings
    /// </summary>
    /// <include file='report.xml' path='report/functions[@name="CSVGStringElement"]/*' />
    [ComVisible(false)]
    internal class CSVGStringList : ISvgStringList {
        private ArrayList objectList = new ArrayList();

        public String appendItem(String newItem) {
            this.objectList.Add(newItem);

            return newItem;
        }

        public void clear() {
            this.objectList.Clear();
        }

        public String getItem(ulong index) {
            return this.objectList[(int)index] as String;
        }

        /// <summary>
        /// Clears the list first, so afterwards it holds only newItem.
        /// </summary>
        public String initialize(String newItem) {
            this.objectList.Clear();

            return appendItem(newItem);
        }

        /// <summary>
        /// Inserting at an index equal to numberOfItems appends at the end.
        /// </summary>
        public String insertItemBefore(String newItem, ulong index) {
            this.objectList.Insert((int)index, newItem);

            return newItem;
        }

        public String removeItem(ulong index) {
            // The removed string is read before RemoveAt so it can be returned.
            String retVal = this.objectList[(int)index] as String;
            this.objectList.RemoveAt((int)index);

            return retVal;
        }

        public String replaceItem(String newItem, ulong index) {
            this.objectList[(int)index] = newItem;

            return newItem;
        }

        public ulong numberOfItems {
            get {
                return (ulong)this.objectList.Count;
            }
        }
    }
}
