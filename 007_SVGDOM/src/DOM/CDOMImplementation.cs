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
			// All three arguments are ignored; the result is an empty document with no root
			// element and no doctype.
			return this.CreateDocument() as IDocument;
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
