/*
 * Declares the element-level members of System.Xml.XmlElement. Getting, setting, testing and
 * removing an attribute each come by plain name and again by local name plus namespace URI. Unlike
 * the DOM.IElement methods, these namespace overloads put the local name before the namespace URI.
 */
using System;
using System.Xml;

namespace DOM
{
    public interface IXmlElement : IXmlNode
    {
        String GetAttribute(String name);
        String GetAttribute(String localName, String namespaceURI);
        XmlAttribute GetAttributeNode(String name);
        XmlAttribute GetAttributeNode(String localName, String namespaceURI);
        XmlNodeList GetElementsByTagName(String name);
        XmlNodeList GetElementsByTagName(String localName, String namespaceURI);
        bool HasAttribute(String name);
        bool HasAttribute(String localName, String namespaceURI);
        void RemoveAllAttributes();
        void RemoveAttribute(String name);
        void RemoveAttribute(String localName, String namespaceURI);
        /// <summary>
        /// Removes the attribute at an Int32 position in the attribute collection and returns the
        /// removed node.
        /// </summary>
        XmlNode RemoveAttributeAt(Int32 i);
        XmlAttribute RemoveAttributeNode(XmlAttribute oldAttr);
        XmlAttribute RemoveAttributeNode(String localName, String namespaceURI);
        void SetAttribute(String name, String value);
        String SetAttribute(String localName, String namespaceURI, String value);
        XmlAttribute SetAttributeNode(XmlAttribute newAttr);
        XmlAttribute SetAttributeNode(String localName, String namespaceURI);
        // XmlElement share a common propertie IsEmpty.
        bool HasAttributes { get; }
        bool IsEmpty { get; set; }
    }
}
