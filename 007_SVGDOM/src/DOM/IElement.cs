/*
 * Declares a DOM element whose attributes are reached in two ways: by qualified name, or, in the
 * NS variants, by namespace URI followed by local name. Attributes can be read and written as
 * plain strings or as Attr nodes, and the node forms return an Attr.
 */
namespace DOM
{
    public interface IElement : INode
    {
        string getAttribute(string name);
        Attr getAttributeNode(string name);
        Attr getAttributeNodeNS(string namespaceURI, string localName);
        string getAttributeNS(string namespaceURI, string localName);
        INodeList getElementsByTagName(string name);
        INodeList getElementsByTagNameNS(string namespaceURI, string localName);
        bool hasAttribute(string name);
        bool hasAttributeNS(string namespaceURI, string localName);
        void removeAttribute(string name);
        Attr removeAttributeNode(Attr oldAttr);
        void removeAttributeNS(string namespaceURI, string localName);
        void setAttribute(string name, string value);
        Attr setAttributeNode(Attr newAttr);
        Attr setAttributeNodeNS(Attr newAttr);
        void setAttributeNS(string namespaceURI, string qualifiedName, string value);

        string tagName { get; }
    }
}
