/*
 * Declares the node-level members of System.Xml.XmlNode, which IXmlDocument and IXmlElement
 * extend. These cover inserting and removing children, cloning, namespace and prefix lookup, XPath
 * selection, and the navigation and content properties. Results are concrete System.Xml types
 * rather than the DOM interfaces, so code using this interface works with XmlNode objects
 * directly.
 */
using System;
using System.Xml;
using System.Xml.XPath;

namespace DOM
{
    public interface IXmlNode
    {
        XmlNode AppendChild(XmlNode newChild);
        XmlNode Clone();
        XmlNode CloneNode(bool deep);
        XPathNavigator CreateNavigator();
        String GetNamespaceOfPrefix(String prefix);
        string GetPrefixOfNamespace(string namespaceURI);
        XmlNode InsertAfter(XmlNode newChild, XmlNode refChild);
        XmlNode InsertBefore(XmlNode newChild, XmlNode refChild);
        void Normalize();
        XmlNode PrependChild(XmlNode newChild);
        void RemoveAll();
        XmlNode RemoveChild(XmlNode oldChild);
        XmlNode ReplaceChild(XmlNode newChild, XmlNode oldChild);
        /// <summary>
        /// Both select methods take an XPath expression, and the overloads with an
        /// XmlNamespaceManager let that expression use prefixes bound in the manager.
        /// </summary>
        XmlNodeList SelectNodes(string xpath);
        XmlNodeList SelectNodes(string xpath, XmlNamespaceManager nsmgr);
        XmlNode SelectSingleNode(string xpath);
        XmlNode SelectSingleNode(string xpath, XmlNamespaceManager nsmgr);
        Boolean Supports(string feature, string version);

        XmlAttributeCollection Attributes { get; }
        string BaseURI { get; }
        XmlNodeList ChildNodes { get; }
        XmlNode FirstChild { get; }
        bool HasChildNodes { get; }
        string InnerText { get; set; }
        string InnerXml { get; set; }
        bool IsReadOnly { get; }
        /// <summary>
        /// Returns a child element by the given name.
        /// </summary>
        XmlElement this[string localname] { get; }
        XmlNode LastChild { get; }
        string LocalName { get; }
        string Name { get; }
        string NamespaceURI { get; }
        XmlNode NextSibling { get; }
        XmlNodeType NodeType { get; }
        string OuterXml { get; }
        XmlDocument OwnerDocument { get; }
        XmlNode ParentNode { get; }
        string Prefix { get; set; }
        XmlNode PreviousSibling { get; }
        string Value { get; set; }
        
    }
}
