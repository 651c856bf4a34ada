/*
 * Declares an entity node with its notation name and its public and system identifiers.
 */
namespace DOM
{
    public interface IEntity : INode
    {
        string notationName { get; }
        string publicId { get; }
        string systemId { get; }
    }
}
