namespace DOM
{
	/// <summary>
	/// Adapter from XmlImplementation to the DOM implementation interface.
	/// </summary>
	public class CDOMImplementation : System.Xml.XmlImplementation, IDOMImplementation
	{
		#region DOMImplementation Members

		public DOM.IDocument createDocument(string namespaceURI, string qualifiedName, DocumentType doctype)
		{
			// The doctype is copied into the new document, because a node of another document
			// cannot be inserted into it; the root element is created with the qualified name.
			CDocument document = new CDocument();
			if (doctype != null)
				document.AppendChild(document.CreateDocumentType(doctype.name, doctype.publicId, doctype.systemId, doctype.internalSubset));
			if (qualifiedName != null)
				document.AppendChild(document.CreateElement(qualifiedName, namespaceURI));
			return document;
		}

		public DOM.DocumentType createDocumentType(string qualifiedName, string publicId, string systemId)
		{
			// Always null; no doctype is created.
			return null;
		}

		public bool hasFeature(string feature, string version)
		{
			return this.HasFeature(feature, version);
		}

		#endregion
	}
}
