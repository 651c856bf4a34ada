/*
 * Declares a factory for documents and document types, plus a query that takes a feature name and
 * a version.
 */
namespace DOM
{
    public interface IDOMImplementation
    {
        IDocument createDocument(string namespaceURI, string qualifiedName, DocumentType doctype);
        DocumentType createDocumentType(string qualifiedName, string publicId, string systemId);
        bool hasFeature(string feature, string version);
    }
}
