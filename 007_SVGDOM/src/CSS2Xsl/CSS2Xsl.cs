/*
 * Turns the CSS text inside the style elements of an XML document into an XSLT 1.0 stylesheet that
 * copies the document and writes each CSS declaration as an attribute on the elements it matches.
 * Initialize stores the source and resets the stylesheet skeleton. CreateXSL then has
 * RecursiveWalk pass each style element's text to ParseStyleValues, which splits it into selector
 * groups and declaration blocks. WriteXslValues reduces each selector to a shape with
 * TranslateToPattern and sends it to one WriteXsl* method, which builds an XPath match key and
 * adds xsl:attribute elements, wrapped in xsl:if when the selector has context, to the xsl:copy
 * stored for that key in _templates. CreateXslDocument finally turns each table entry into an
 * xsl:template under the stylesheet root; all nodes come from _xslDocument, so the table and the
 * document are rebuilt together.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using System.Collections;
using System.Collections.Specialized;

namespace CSS2Xsl
{
    /// <summary>
    /// Selectors whose shape has no case in WriteXslValues are skipped without error, so only the
    /// listed forms have any effect on the output.
    /// </summary>
    public class Css2Xsl
    {
        /// <summary>
        /// Set to true once at least one style element has been parsed; CreateXSL returns null
        /// while it is false.
        /// </summary>
        protected bool _bFoundStyles;
        /// <summary>
        /// Source whose style elements are read; it stays null until Initialize runs, so CreateXSL
        /// before Initialize throws NullReferenceException.
        /// </summary>
        protected XmlDocument _cssDocument;
        /// <summary>
        /// The xsl:stylesheet element that receives every generated template.
        /// </summary>
        protected XmlElement _rootElement;
        /// <summary>
        /// Maps an XPath match string to the xsl:copy for that template; rules whose selectors
        /// reduce to the same key add to the same copy, in the order they appear in the CSS.
        /// </summary>
        protected Hashtable _templates;
        protected XPathNavigator _xpathNavigator;
        protected XmlDocument _xslDocument;
        /// <summary>
        /// XSLT namespace URI given to every created xsl:* element.
        /// </summary>
        protected string xsl = "http://www.w3.org/1999/XSL/Transform";

        /// <summary>
        /// Builds an empty stylesheet at once, but Initialize must still supply the CSS document
        /// before CreateXSL is called.
        /// </summary>
        public Css2Xsl()
        {
            SetUpTransformDocument();
        }

        /// <summary>
        /// Returns the stylesheet, or null when the source has no style element at all; an empty
        /// style element still counts and yields a stylesheet with only the catch-all template.
        /// </summary>
        public IXPathNavigable CreateXSL()
        {
            // RecursiveWalk searches the whole of _cssDocument, so the navigator passed here does
            // not change the result.
            RecursiveWalk(_cssDocument.CreateNavigator());
            if (_bFoundStyles)
                return _xslDocument;
            return null;
        }

        /// <summary>
        /// Template order in the output follows Hashtable enumeration, which is unspecified, so it
        /// need not match the order of the CSS rules.
        /// </summary>
        private void CreateXslDocument()
        {
            IDictionaryEnumerator t = _templates.GetEnumerator();
            while (t.MoveNext())
            {
                XmlElement tTemplate = XslWriteTemplate((string)t.Key);
                XmlElement tCopy = (XmlElement)t.Value;
                // apply-templates is appended only here, after every rule has been processed, so
                // all xsl:attribute and xsl:if children come before child content is produced;
                // XSLT does not allow attributes to be added to an element after its children. It
                // also makes each copy recurse into the source children.
                XmlElement tApply = _xslDocument.CreateElement("xsl", "apply-templates", xsl);
                tCopy.AppendChild(tApply);
                tTemplate.AppendChild(tCopy);
                _rootElement.AppendChild(tTemplate);
            }
        }

        /// <summary>
        /// Discards the previous stylesheet and template table, so a single instance can convert
        /// several documents in turn.
        /// </summary>
        public void Initialize(XmlDocument cssDocument)
        {
            _cssDocument = cssDocument;
            SetUpTransformDocument();
        }

        /// <summary>
        /// Single-pass tokenizer: characters build a selector, a comma or '{' ends it, and each
        /// '{...}' block is split into declarations and handed to WriteXslValues with the selectors
        /// collected so far. Example: "rect, circle { fill: red; stroke: blue }" gives targets
        /// "rect" and "circle" and styles "fill: red" and "stroke: blue" in one call.
        /// </summary>
        private void ParseStyleValues(string _css)
        {
            // Selectors gathered since the last block; cleared after each block is written.
            StringCollection targets = new StringCollection();

            string css = _css.Trim();
            string target = "";

            // hadTarget is true while target holds at least one character; hadWhiteSpace records a
            // gap so that exactly one space goes in before the next character, e.g. "g   >\n rect"
            // becomes "g > rect", and leading gaps are dropped.
            bool hadTarget = false;
            bool inComment = false;
            bool hadWhiteSpace = false;

            // aChar holds the previous character and bChar the current one, so two-character
            // comment markers can be recognised; starting at NUL means the first character cannot
            // complete a marker.
            char aChar = '\x0000';
            char bChar = aChar;

            for (int i = 0; i < css.Length; i++)
                {
                aChar = bChar;
                bChar = css[i];

                // The '/' was already appended to target on the previous pass, so clearing target
                // here removes it; selectors already moved into targets are kept.
                if ((aChar == '/') && (bChar == '*'))
                    {
                    inComment = true;
                    hadTarget = false;
                    target = "";
                    }

                else if ((aChar == '*') && (bChar == '/'))
                    {
                    // This test comes before the comment branch, so the closing marker is seen
                    // while inComment is true; the '*' before it was absorbed like whitespace.
                    inComment = false;
                    }

                else if ((char.IsWhiteSpace(bChar)) || inComment)
                    {
                    // Characters inside a comment are treated as whitespace and never reach
                    // target; after the comment, the pending space is written only if the selector
                    // already has text.
                    hadWhiteSpace = true;
                    }

                else if (bChar == '{')
                    {
                    // A selector ended by '{' rather than a comma is flushed here.
                    if (hadTarget)
                        {
                        targets.Add(target);
                        target = "";
                        hadTarget = false;
                        }
                    // The body is everything up to the next '}', so a '}' inside a value ends it
                    // early, and a block with no '}' drives css[j] past the end, which throws
                    // IndexOutOfRangeException.
                    int j = i + 1;
                    char xChar;
                    while ((xChar = css[j]) != '}')
                        j++;
                    string style = css.Substring(i + 1, j - i - 1);
                    // Splitting on ';' and dropping blank pieces means a trailing semicolon or
                    // ";;" adds nothing; comments inside a block are not removed and stay part of
                    // a declaration.
                    string[] styles = style.Split(';');
                    StringCollection newStyles = new StringCollection();
                    foreach (string newStyle in styles)
                        if (newStyle.Trim().Length > 0)
                            newStyles.Add(newStyle.Trim());
                    // Every selector in the group receives the same declaration list.
                    WriteXslValues(targets, newStyles);
                    targets.Clear();
                    newStyles.Clear();
                    // Parsing resumes after the '}' because the loop's i++ steps past j; bChar
                    // still holds '{' for the next comparison.
                    i = j;
                    }

                else
                    {
                    switch (bChar)
                        {
                        // A comma ends the current selector; a comma at the start or right after
                        // another comma adds nothing because hadTarget is false.
                        case ',':
                            if (hadTarget)
                                {
                                targets.Add(target);
                                target = "";
                                hadTarget = false;
                                }
                            break;

                        default:
                            // Double quotes become single quotes so attribute selectors match the
                            // "[F='G']" shapes in WriteXslValues and their values sit inside
                            // single-quoted XPath literals.
                            if (bChar == '"')
                                bChar = '\'';
                            // Combinators such as '>' and '+' also arrive here, so spacing around
                            // them exists only if the CSS had it: "g>rect" stays unspaced and does
                            // not match the "E > F" shape.
                            if (hadWhiteSpace)
                                {
                                if (hadTarget)
                                    target += ' ';
                                }
                            hadTarget = true;
                            target += bChar;
                            hadWhiteSpace = false;
                            break;
                        }
                    }
                }
        }

        /// <summary>
        /// Takes every element whose qualified name is "style" anywhere in _cssDocument, so a
        /// prefixed element such as svg:style is not found; rules from all style elements
        /// accumulate in one template table.
        /// </summary>
        public void RecursiveWalk(XPathNavigator nav)
        {
            XmlNodeList elements = _cssDocument.GetElementsByTagName("style");
            for (int i = 0; i < elements.Count; i++)
                {
                ParseStyleValues(elements[i].InnerText);
                _bFoundStyles = true;
                }
            CreateXslDocument();
        }

        /// <summary>
        /// Writes the current stylesheet even when no styles were found; any exception while saving
        /// is swallowed and reported only as false.
        /// </summary>
        public bool Save(string filename)
        {
            try
                {
                _xslDocument.Save(filename);
                }
            catch
                { return false; }
            return true;
        }

        /// <summary>
        /// Loads a fixed skeleton, an xsl:stylesheet whose xsl:output asks for XML with the SVG 1.1
        /// public and system doctype, and reseeds the table with a catch-all "*" entry.
        /// </summary>
        private void SetUpTransformDocument()
        {
            _xslDocument = new XmlDocument();
            // With no resolver set, no external entity or DTD is fetched for this document.
            _xslDocument.XmlResolver = null;

            _xslDocument.LoadXml(
                "<?xml version=\"1.0\" standalone=\"no\"?>" +
                "<xsl:stylesheet version=\"1.0\" xmlns:xsl=\"http://www.w3.org/1999/XSL/Transform\" xmlns:svg=\"http://www.w3.org/2000/svg\">" +
                "<xsl:output method=\"xml\" encoding=\"utf-8\" doctype-public=\"-//W3C//DTD SVG 1.1//EN\" " +
                "doctype-system=\"http://www.w3.org/Graphics/SVG/1.1/DTD/svg11.dtd\"/>" +
                "</xsl:stylesheet>");

            _rootElement = _xslDocument.DocumentElement;
            // Copies already in the table belong to the discarded document, so the table must be
            // recreated with it.
            _templates = new Hashtable();

            // The "*" entry is a plain copy with no attributes; in XSLT 1.0 a bare "*" pattern has
            // priority -0.5 against 0.5 for the predicate patterns built here, so it only handles
            // elements no other template matches, copying them and recursing.
            string match = "*";
            XmlElement copy;

            // The table was just created, so both checks take the else branch here; the same
            // lookup-then-store shape in each WriteXsl* method is where reuse matters.
            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        /// <summary>
        /// Reduces a selector to a shape string. Each run of name characters becomes one letter,
        /// taken in order starting from 'E'. The characters ". # &gt; + = ' | [ ]"
        /// and space are kept, '*' is dropped, and everything from ':' onward is copied verbatim.
        /// Worked examples: "rect" gives "E", "g &gt; rect" gives "E &gt; F", ".a[x='1']" gives
        /// ".E[F='G']", and "*:first-child" gives ":first-child".
        /// </summary>
        private string TranslateToPattern(string target)
        {
            string output = "";
            bool isLetter = false;
            bool isPsuedoClassOrElement = false;
            // Starts one below 'E' because the letter is incremented before it is written.
            char newChar = 'D';

            for (int i = 0; i < target.Length; i++)
                {
                char itemChar = target[i];

                // '*' is dropped but still ends a name run, so "a*b" yields "EF" and "*.warn"
                // yields ".E", the same shape as ".warn".
                if (itemChar == '*')
                    {
                    isLetter = false;
                    isPsuedoClassOrElement = false;
                    continue;
                    }

                // These characters end both a name run and a pseudo-class run, so a '[' after
                // ":first-child" returns to letter mapping; for example "#main > #side" yields "#E
                // > #F".
                if (".#>+='|[] ".IndexOf(itemChar) >= 0)
                    {
                    output += itemChar;
                    isLetter = false;
                    isPsuedoClassOrElement = false;
                    continue;
                    }

                // Text after ':' is copied up to the next kept character, so the pseudo-class name
                // becomes part of the shape and only "first-child" has a matching case.
                if ((itemChar == ':') || isPsuedoClassOrElement)
                    {
                    output += itemChar;
                    isPsuedoClassOrElement = true;
                    continue;
                    }

                // Later characters of a run add nothing, so "rect" and "r" both give "E"; digits,
                // hyphens and underscores count as name characters.
                if (!isLetter)
                    {
                    newChar++;
                    output += newChar;
                    isLetter = true;
                    continue;
                    }
                }
            return output;
        }

        /// <summary>
        /// Writes unconditional attributes into the "*" template seeded by SetUpTransformDocument,
        /// so they reach only elements no higher-priority template matches.
        /// </summary>
        private void WriteXslAny(string target, StringCollection styles)
        {
            string match = target;
            XmlElement copy;

            // Reusing an existing copy means a repeated selector appends more xsl:attribute
            // children; in XSLT a later attribute with the same name replaces an earlier one, so
            // the rule written last wins, and since copy-of @* comes first, CSS values also
            // override source attributes of the same name.
            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            // Storing back is a no-op when the key existed; only new keys are added.
            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslAnyFirstChild(string target, StringCollection styles)
        {
            // The key ignores target; in a match pattern "*[1]" matches an element that is the
            // first element child of its parent.
            string match = "*[1]";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslAnyWithAttribute(string target, StringCollection styles)
        {
            // For "[x]" this gives "*[@x]": Substring(1) drops the opening bracket and the closing
            // one is reused.
            string match = "*[@" + target.Substring(1);
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslAnyWithAttributeValue(string target, StringCollection styles)
        {
            // "[x='1']" gives "*[@x='1']", built the same way as the bare attribute case.
            string match = "*[@" + target.Substring(1);
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslAnyWithClass(string target, StringCollection styles)
        {
            // ".warn" gives "*[@class='warn']"; the whole class attribute is compared, so an
            // element with class "warn big" does not match.
            string match = "*[@class='" + target.Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslAnyWithId(string target, StringCollection styles)
        {
            // "#main" gives "*[@id='main']".
            string match = "*[@id='" + target.Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        /// <summary>
        /// ".a &gt; .b" splits into ".a", "&gt;" and ".b"; the key comes from the last part and the
        /// xsl:if tests the parent's class.
        /// </summary>
        private void WriteXslClassChildOfClass(string target, StringCollection styles)
        {
            string[] targets = target.Split(' ');

            string match = "*[@class='" + targets[2].Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            // The xsl:if goes into the same copy as plain ".b" rules, so its attributes follow any
            // unconditional ones already appended and override them when the test holds.
            XmlElement e = XslWriteIf("parent::node()[@class='" + targets[0].Substring(1) + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslClassDescendantOfElement(string target, StringCollection styles)
        {
            // Split() with no arguments splits on whitespace, so "g .b" gives "g" and ".b"; the
            // test accepts any ancestor with that local name.
            string[] targets = target.Split();

            string match = "*[@class='" + targets[1].Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("ancestor::node()[local-name()='" + targets[0] + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslClassFirstChild(string target, StringCollection styles)
        {
            // ".a:first-child" gives "*[@class='a'][1]"; [1] is applied after the class filter, so
            // it matches the first sibling carrying that class.
            string[] targets = target.Split(':');

            string match = "*[@class='" + targets[0].Substring(1) + "'][1]";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslClassFirstChildOfAttribute(string target, StringCollection styles)
        {
            // Splitting on space and colon turns ".a b:first-child" into ".a", "b" and
            // "first-child"; the key is the first b among its siblings and the test checks only
            // the immediate parent's class.
            string[] targets = target.Split(' ', ':');

            string match = "*[local-name()='" + targets[1] + "'][1]";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("parent::node()[@class='" + targets[0].Substring(1) + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslClassPrecededByClass(string target, StringCollection styles)
        {
            // ".a + .b" keys on class b; the test accepts any earlier sibling with class a, not
            // only the one right before.
            string[] targets = target.Split(' ');

            string match = "*[@class='" + targets[2].Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("preceding-sibling::node()[@class='" + targets[0].Substring(1) + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslClassWithAttribute(string target, StringCollection styles)
        {
            // Splitting ".a[x]" on the brackets gives ".a", "x" and an empty tail; the test "@x"
            // is true when the attribute exists.
            string[] targets = target.Split('[', ']');

            string match = "*[@class='" + targets[0].Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("@" + targets[1]);

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslClassWithAttributeValue(string target, StringCollection styles)
        {
            // ".a[x='1']" gives the test "@x='1'", an exact string comparison.
            string[] targets = target.Split('[', ']');

            string match = "*[@class='" + targets[0].Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("@" + targets[1]);

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElement(string target, StringCollection styles)
        {
            // local-name() ignores namespace and prefix, so "rect" matches rect elements inside or
            // outside the SVG namespace.
            string match = "*[local-name()='" + target + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElementChildOfElement(string target, StringCollection styles)
        {
            // "g > rect" gives key "*[local-name()='rect']" with a parent test on g, sharing the
            // template of plain "rect" rules.
            string[] targets = target.Split(' ');

            string match = "*[local-name()='" + targets[2] + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("parent::node()[local-name()='" + targets[0] + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElementDescendantOfClass(string target, StringCollection styles)
        {
            // ".a rect" keys on rect and accepts any ancestor whose class is exactly a.
            string[] targets = target.Split();

            string match = "*[local-name()='" + targets[1] + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("ancestor::node()[@class='" + targets[0].Substring(1) + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElementDescendantOfElement(string target, StringCollection styles)
        {
            // "g rect" keys on rect and accepts any ancestor named g.
            string[] targets = target.Split();

            string match = "*[local-name()='" + targets[1] + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("ancestor::node()[local-name()='" + targets[0] + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElementDescendantOfId(string target, StringCollection styles)
        {
            // "#main rect" keys on rect and accepts any ancestor whose id is main.
            string[] targets = target.Split();

            string match = "*[local-name()='" + targets[1] + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("ancestor::node()[@id='" + targets[0].Substring(1) + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElementFirstChild(string target, StringCollection styles)
        {
            // "rect:first-child" gives "*[local-name()='rect'][1]", the first rect among its
            // siblings.
            string[] targets = target.Split(':');

            string match = "*[local-name()='" + targets[0] + "'][1]";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElementPrecededByElement(string target, StringCollection styles)
        {
            // "a + b" keys on b; the test accepts any earlier sibling named a.
            string[] targets = target.Split(' ');

            string match = "*[local-name()='" + targets[2] + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("preceding-sibling::node()[local-name()='" + targets[0] + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElementWithAttribute(string target, StringCollection styles)
        {
            // "rect[x]" keys on rect with the test "@x".
            string[] targets = target.Split('[', ']');

            string match = "*[local-name()='" + targets[0] + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("@" + targets[1]);

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElementWithAttributeValue(string target, StringCollection styles)
        {
            // "rect[x='1']" keys on rect with the test "@x='1'".
            string[] targets = target.Split('[', ']');

            string match = "*[local-name()='" + targets[0] + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("@" + targets[1]);

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElementWithClass(string target, StringCollection styles)
        {
            // "rect.warn" splits on '.' into "*[local-name()='rect'][@class='warn']", a key
            // separate from both "rect" and ".warn".
            string[] targets = target.Split('.');

            string match = "*[local-name()='" + targets[0] + "'][@class='" + targets[1] + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslElementWithId(string target, StringCollection styles)
        {
            // "rect#a" splits on '#' into "*[local-name()='rect'][@id='a']".
            string[] targets = target.Split('#');

            string match = "*[local-name()='" + targets[0] + "'][@id='" + targets[1] + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslIdChildOfId(string target, StringCollection styles)
        {
            // "#a > #b" keys on id b and tests the parent's id.
            string[] targets = target.Split(' ');

            string match = "*[@id='" + targets[2].Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("parent::node()[@id='" + targets[0].Substring(1) + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslIdDescendantOfElement(string target, StringCollection styles)
        {
            // "g #b" keys on id b and accepts any ancestor named g.
            string[] targets = target.Split();

            string match = "*[@id='" + targets[1].Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("ancestor::node()[local-name()='" + targets[0] + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslIdFirstChild(string target, StringCollection styles)
        {
            // "#a:first-child" gives "*[@id='a'][1]".
            string[] targets = target.Split(':');

            string match = "*[@id='" + targets[0].Substring(1) + "'][1]";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XslWriteAttributes(copy, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslidFirstChildOfAttribute(string target, StringCollection styles)
        {
            // "#a b:first-child" keys on the first b among its siblings and tests only the
            // parent's id.
            string[] targets = target.Split(' ', ':');

            string match = "*[local-name()='" + targets[1] + "'][1]";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("parent::node()[@id='" + targets[0].Substring(1) + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslIdPrecededByClass(string target, StringCollection styles)
        {
            // "#a + #b" keys on id b; the test accepts any earlier sibling whose id is a.
            string[] targets = target.Split(' ');

            string match = "*[@id='" + targets[2].Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("preceding-sibling::node()[@id='" + targets[0].Substring(1) + "']");

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslIdWithAttribute(string target, StringCollection styles)
        {
            // "#a[x]" keys on id a with the test "@x".
            string[] targets = target.Split('[', ']');

            string match = "*[@id='" + targets[0].Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("@" + targets[1]);

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        private void WriteXslIdWithAttributeValue(string target, StringCollection styles)
        {
            // "#a[x='1']" keys on id a with the test "@x='1'".
            string[] targets = target.Split('[', ']');

            string match = "*[@id='" + targets[0].Substring(1) + "']";
            XmlElement copy;

            if (_templates.ContainsKey(match))
                copy = (XmlElement)_templates[match];
            else
                copy = XslWriteCopy();

            XmlElement e = XslWriteIf("@" + targets[1]);

            copy.AppendChild(e);
            XslWriteAttributes(e, styles);

            if (_templates.ContainsKey(match))
                _templates[match] = copy;
            else
                _templates.Add(match, copy);
        }

        /// <summary>
        /// Dispatches each selector of a group by its shape; the result is always true and
        /// ParseStyleValues ignores it.
        /// </summary>
        private bool WriteXslValues(StringCollection targets, StringCollection styles)
        {
            foreach (string tString in targets)
                {
                string pattern = TranslateToPattern(tString);
                // tString is never empty, since ParseStyleValues only adds a selector after taking
                // a character; one leading '*' is removed so "*.warn" is handled as ".warn".
                string t = (tString[0] == '*') ? tString.Substring(1) : tString;

                // Shapes are compared exactly, so "E > F" needs spaces on both sides of '>', and a
                // selector with three name parts or another pseudo-class falls through with no
                // output.
                switch (pattern)
                    {
                    // A lone "*" reduces to an empty shape, and t is empty here, so the key "*" is
                    // passed explicitly.
                    case "": // Universal Selector
                        WriteXslAny("*", styles);
                        break;

                    case "E": // Type Selector
                        WriteXslElement(t, styles);
                        break;

                    case ".E": // Class Selector
                        WriteXslAnyWithClass(t, styles);
                        break;

                    case ".E F": // Descendant Selectors
                        WriteXslElementDescendantOfClass(t, styles);
                        break;

                    case "#E": // ID Selector
                        WriteXslAnyWithId(t, styles);
                        break;

                    case "#E F":
                        WriteXslElementDescendantOfId(t, styles);
                        break;

                    case "E.F": // Type Selector & Class Selector
                        WriteXslElementWithClass(t, styles);
                        break;

                    case "E#F": // Type Selector & ID Selector
                        WriteXslElementWithId(t, styles);
                        break;

                    case "E F": // Descendant Selectors
                        WriteXslElementDescendantOfElement(t, styles);
                        break;

                    case "E .F": // Descendant Selectors
                        WriteXslClassDescendantOfElement(t, styles);
                        break;

                    case "E #F": // Descendant Selectors
                        WriteXslIdDescendantOfElement(t, styles);
                        break;

                    case "E > F": // Child Selectors
                        WriteXslElementChildOfElement(t, styles);
                        break;

                    case ".E > .F": // Child Selectors
                        WriteXslClassChildOfClass(t, styles);
                        break;

                    case "#E > #F": // Child Selectors
                        WriteXslIdChildOfId(t, styles);
                        break;

                    case "E + F": // Adjacent Sibling Selectors
                        WriteXslElementPrecededByElement(t, styles);
                        break;

                    case ".E + .F": // Adjacent Sibling Selectors
                        WriteXslClassPrecededByClass(t, styles);
                        break;

                    case "#E + #F": // Adjacent Sibling Selectors
                        WriteXslIdPrecededByClass(t, styles);
                        break;

                    case ":first-child": // First-Child Pseudo-Class	
                        WriteXslAnyFirstChild(t, styles);
                        break;

                    case "E:first-child": // First-Child Pseudo-Class
                        WriteXslElementFirstChild(t, styles);
                        break;

                    case ".E:first-child": // First-Child Pseudo-Class
                        WriteXslClassFirstChild(t, styles);
                        break;

                    case "#E:first-child": // First-Child Pseudo-Class
                        WriteXslIdFirstChild(t, styles);
                        break;

                    case ".E F:first-child": // First-Child Pseudo-Class
                        WriteXslClassFirstChildOfAttribute(t, styles);
                        break;

                    case "#E F:first-child": // First-Child Pseudo-Class
                        WriteXslidFirstChildOfAttribute(t, styles);
                        break;

                    case "[E]": // Attribute Selector
                        WriteXslAnyWithAttribute(t, styles);
                        break;

                    case "E[F]": // Attribute Selector
                        WriteXslElementWithAttribute(t, styles);
                        break;

                    case ".E[F]": // Attribute Selector
                        WriteXslClassWithAttribute(t, styles);
                        break;

                    case "#E[F]": // Attribute Selector
                        WriteXslIdWithAttribute(t, styles);
                        break;

                    case "[E='F']": // Attribute Selector
                        WriteXslAnyWithAttributeValue(t, styles);
                        break;

                    case "E[F='G']": // Attribute Selector
                        WriteXslElementWithAttributeValue(t, styles);
                        break;

                    case ".E[F='G']": // Attribute Selector
                        WriteXslClassWithAttributeValue(t, styles);
                        break;

                    case "#E[F='G']": // Attribute Selector
                        WriteXslIdWithAttributeValue(t, styles);
                        break;
                    }
                }

            return true;
        }

        /// <summary>
        /// Each declaration becomes one xsl:attribute named by the text before the first colon,
        /// with the trimmed text after it as content: "fill: red" gives fill = red. A declaration
        /// with no colon throws IndexOutOfRangeException at vals[1], and text after a second colon
        /// is dropped.
        /// </summary>
        private void XslWriteAttributes(XmlElement element, StringCollection styles)
        {
            XmlAttribute att = null;
            foreach (string ss in styles)
                {
                string s = ss.Trim();

                string[] vals = s.Split(':');

                XmlElement attrib = _xslDocument.CreateElement("xsl", "attribute", xsl);

                att = _xslDocument.CreateAttribute("xsl", "name", "");
                att.Value = vals[0];
                attrib.InnerText = vals[1].Trim();
                attrib.Attributes.Append(att);
                element.AppendChild(attrib);
                }
        }

        /// <summary>
        /// Builds the shallow copy at the heart of every template: the element itself plus all its
        /// source attributes through copy-of; CSS attributes and, at the end, apply-templates are
        /// appended after it.
        /// </summary>
        private XmlElement XslWriteCopy()
        {
            XmlElement copy = _xslDocument.CreateElement("xsl", "copy", xsl);
            XmlElement copyOf = XslWriteCopyOf();

            copy.AppendChild(copyOf);

            return copy;
        }

        private XmlElement XslWriteCopyOf()
        {
            XmlAttribute att = null;

            XmlElement copyOf = _xslDocument.CreateElement("xsl", "copy-of", xsl);

            att = _xslDocument.CreateAttribute("xsl", "select", "");
            // "@*" selects every attribute of the current source element.
            att.Value = "@*";
            copyOf.Attributes.Append(att);

            return copyOf;
        }

        /// <summary>
        /// The condition is written unchanged into the test attribute, so selector text such as a
        /// quoted value goes straight into the XPath expression.
        /// </summary>
        private XmlElement XslWriteIf(string test)
        {
            XmlAttribute att = null;

            XmlElement e = _xslDocument.CreateElement("xsl", "if", xsl);

            att = _xslDocument.CreateAttribute("xsl", "test", "");
            att.Value = test;
            e.Attributes.Append(att);

            return e;
        }

        /// <summary>
        /// The table key is used unchanged as the template's match pattern.
        /// </summary>
        private XmlElement XslWriteTemplate(string match)
        {
            XmlAttribute att = null;

            XmlElement e = _xslDocument.CreateElement("xsl", "template", xsl);

            att = _xslDocument.CreateAttribute("xsl", "match", "");
            att.Value = match;
            e.Attributes.Append(att);

            return e;
        }
    }
}
