/*
 * Declares a notation node that adds public and system identifiers to INode.
 */
namespace DOM
{
    public interface INotation : INode
    {
        string publicId { get; }
        string systemId { get; }
    }
}
