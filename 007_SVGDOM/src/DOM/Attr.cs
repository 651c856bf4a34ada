/*
 * Declares a DOM attribute node with its name, owning element, specified flag and value.
 */
namespace DOM
{
    public interface Attr : INode
    {
        string name { get; }
        IElement ownerElement { get; }
        bool specified { get; }
        string value { get; set; }
    }
}
