/*
 * Declares the document-level members of System.Xml.XmlDocument as an interface. These cover
 * node-change events, Create methods for each node kind, lookup, loading and saving, and document
 * properties. Names and signatures match XmlDocument's own and use the concrete XmlNode-derived
 * types, so a class derived from XmlDocument can satisfy this interface with its inherited public
 * members.
 */
using System;
using System.Xml;

namespace DOM
{
    public interface IXmlDocument : IXmlNode
    {
        /// <summary>
        /// Each -ing event is raised before a change and its -ed partner after it, for changes,
        /// insertions and removals.
        /// </summary>
        event XmlNodeChangedEventHandler NodeChanged;
        event XmlNodeChangedEventHandler NodeChanging;
        event XmlNodeChangedEventHandler NodeInserted;
        event XmlNodeChangedEventHandler NodeInserting;
        event XmlNodeChangedEventHandler NodeRemoved;
        event XmlNodeChangedEventHandler NodeRemoving;
      
        /// <summary>
        /// The Create overloads differ in how the name is given: one name, a qualified name plus
        /// namespace URI, or a separate prefix, local name and namespace URI.
        /// </summary>
        XmlAttribute CreateAttribute(String Name);
        XmlAttribute CreateAttribute(String qualifiedName, String namespaceURI);
        XmlAttribute CreateAttribute(String prefix, String localName, String namespaceURI);
        XmlCDataSection CreateCDataSection(String data);
        XmlComment CreateComment(String data);
        XmlDocumentFragment CreateDocumentFragment();
        XmlDocumentType CreateDocumentType(String name, String publicId, String systemId, String internalSubset);
        XmlElement CreateElement(String Name);
        XmlElement CreateElement(String qualifiedName, String namespaceURI);
        XmlElement CreateElement(String prefix, String localName, String namespaceURI);
        XmlEntityReference CreateEntityReference(String name);
        /// <summary>
        /// CreateNode accepts the node type either as a string or as an XmlNodeType value.
        /// </summary>
        XmlNode CreateNode(String nodeTypeString, String name, String namespaceURI);
        XmlNode CreateNode(XmlNodeType type, String name, String namespaceURI);
        XmlNode CreateNode(XmlNodeType type, String prefix, String name, String namespaceURI);
        XmlProcessingInstruction CreateProcessingInstruction(String target, String data);
        XmlSignificantWhitespace CreateSignificantWhitespace(String text);
        XmlText CreateTextNode(String text);
        XmlWhitespace CreateWhitespace(String text);
        XmlDeclaration CreateXmlDeclaration(String version, String encoding, String standalone);
        XmlElement GetElementById(String elementId);
        XmlNodeList GetElementsByTagName(String name);
        XmlNodeList GetElementsByTagName(String localName, String namespaceURI);
        XmlNode ImportNode(XmlNode node, bool deep);
        /// <summary>
        /// Load and Save each accept a stream, a text reader or writer, a file name, or an
        /// XmlReader or XmlWriter.
        /// </summary>
        void Load(System.IO.Stream inStream);
        void Load(System.IO.TextReader txtReader);
        void Load(String filename);
        void Load(XmlReader reader);
        void LoadXml(String xml);
        XmlNode ReadNode(XmlReader reader);
        void Save(System.IO.Stream outStream);
        void Save(System.IO.TextWriter writer);
        void Save(String filename);
        void Save(XmlWriter w);
        void WriteTo(XmlWriter w);

        XmlElement DocumentElement { get; }
        XmlDocumentType DocumentType { get; }
        XmlImplementation Implementation { get; }
        XmlNameTable NameTable { get; }
        bool PreserveWhitespace { get; set; }
        /// <summary>
        /// The resolver is write-only here, so callers can replace it but cannot read it back.
        /// </summary>
        XmlResolver XmlResolver { set; }
    }


}
