/*
 * Declares a collection of nodes that can be reached by name, optionally qualified by namespace,
 * or by an unsigned index alongside a length count.
 */
namespace DOM
{
    public interface INamedNodeMap
    {
        INode getNamedItem(string name);
        INode getNamedItemNS(string namespaceURI, string localName);
        INode item(ulong index);
        INode removeNamedItem(string name);
        INode removeNamedItemNS(string namespaceURI, string localName);
        INode setNamedItem(INode arg);
        INode setNamedItemNS(INode arg);

        ulong length { get; }
    }
}
