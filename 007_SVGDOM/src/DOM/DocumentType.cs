/*
 * Declares a document type node with its name, identifiers, internal subset, and maps of entities
 * and notations.
 */
namespace DOM
{
    public interface DocumentType : INode
    {
        INamedNodeMap entities { get; }
        string internalSubset { get; }
        string name { get; }
        INamedNodeMap notations { get; }
        string publicId { get; }
        string systemId { get; }
    }
}
