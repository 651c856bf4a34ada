/*
 * Declares a DOM document. Its factory methods create each kind of node, it finds elements by id
 * or by tag name, and importNode brings in a node from another document. Because it extends INode,
 * a document is also the root of its own node tree.
 */
namespace DOM
{
    public interface IDocument : INode
    {
        Attr createAttribute(string name);
        Attr createAttributeNS(string namespaceURI, string qualifiedName);
        CDATASection createCDATASection(string data);
        IComment createComment(string data);
        IDocumentFragment createDocumentFragment();
        IElement createElement(string tagName);
        IElement createElementNS(string namespaceURI, string qualifiedName);
        IEntityReference createEntityReference(string name);
        IProcessingInstruction createProcessingInstruction(string target, string data);
        IText createTextNode(string data);
        IElement getElementById(string elementId);
        INodeList getElementsByTagName(string tagname);
        INodeList getElementsByTagNameNS(string namespaceURI, string localName);
        INode importNode(INode importedNode, bool deep);

        DocumentType doctype { get; }
        IElement documentElement { get; }
        IDOMImplementation implementation { get; }
    }
}
