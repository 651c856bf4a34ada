/*
 * Declares the base DOM node that most DOM interfaces here extend. It covers tree edits that take
 * and return nodes, parent and sibling navigation, names and namespaces, and attributes. nodeType
 * is an unsigned 16-bit code, and nodeValue and prefix are the only settable properties.
 */
namespace DOM
{
    public interface INode
    {
        INode appendChild(INode newChild);
        INode cloneNode(bool deep);
        bool hasAttributes();
        bool hasChildNodes();
        INode insertBefore(INode newChild, INode refChild);
        bool isSupported(string feature, string version);
        void normalize();
        INode removeChild(INode oldChild);
        INode replaceChild(INode newChild, INode oldChild);

        INamedNodeMap attributes { get; }
        INodeList childNodes { get; }
        INode firstChild { get; }
        INode lastChild { get; }
        string localName { get; }
        string namespaceURI { get; }
        INode nextSibling { get; }
        string nodeName { get; }
        ushort nodeType { get; }
        string nodeValue { get; set; }
        IDocument ownerDocument { get; }
        INode parentNode { get; }
        string prefix { get; set; }
        INode previousSibling { get; }
    }
}
