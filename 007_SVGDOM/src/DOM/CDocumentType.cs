/*
 * Adapts XmlDocumentType to the DOM DocumentType interface: each DOM member forwards to the
 * inherited System.Xml member on the same node, and the entity and notation maps are handed out
 * wrapped in CNamedNodeMap. The name and the public, system and internal-subset strings are fixed
 * by the constructor, which passes them straight to the base class together with the owning
 * document. Tree methods cast node arguments to XmlNode and return results through the as
 * operator.
 */
using System;

namespace DOM
{
	public class CDocumentType : System.Xml.XmlDocumentType, DocumentType
	{
		public CDocumentType(string name,
			string publicId, string systemId, string internalSubset, System.Xml.XmlDocument doc)
			: base (name, publicId, systemId, internalSubset, doc)
		{
		}
		#region INode Members

		public DOM.INode appendChild(DOM.INode newChild)
		{
			return this.AppendChild((System.Xml.XmlNode)newChild) as INode;
		}

		public DOM.INode cloneNode(bool deep)
		{
			return this.CloneNode(deep) as INode;
		}

		public bool hasAttributes()
		{
			// A doctype carries no attribute collection, so Attributes can be null, which counts
			// as having none.
			return this.Attributes != null && this.Attributes.Count > 0;
		}

		public bool hasChildNodes()
		{
			return this.HasChildNodes;
		}

		public DOM.INode insertBefore(DOM.INode newChild, DOM.INode refChild)
		{
			return this.InsertBefore((System.Xml.XmlNode)newChild, (System.Xml.XmlNode)refChild) as INode;
		}

		public bool isSupported(string feature, string version)
		{
			return this.Supports(feature, version);
		}

		public void normalize()
		{
			this.Normalize();
		}

		public DOM.INode removeChild(DOM.INode oldChild)
		{
			return this.RemoveChild((System.Xml.XmlNode)oldChild) as INode;
		}

		public DOM.INode replaceChild(DOM.INode newChild, DOM.INode oldChild)
		{
			return this.ReplaceChild((System.Xml.XmlNode)newChild, (System.Xml.XmlNode)oldChild) as INode;
		}

		public DOM.INamedNodeMap attributes
		{
			get
			{
				// A doctype has no attribute map in the DOM, so this is null.
				return null;
			}
		}

		public DOM.INodeList childNodes
		{
			get
			{
				return new CNodeList(this.ChildNodes);
			}
		}

		public DOM.INode firstChild
		{
			get
			{
				return this.FirstChild as INode;
			}
		}

		public DOM.INode lastChild
		{
			get
			{
				return this.LastChild as INode;
			}
		}

		public string localName
		{
			get
			{
				return this.LocalName;
			}
		}

		public string namespaceURI
		{
			get
			{
				return this.NamespaceURI;
			}
		}

		public DOM.INode nextSibling
		{
			get
			{
				return this.NextSibling as INode;
			}
		}

		public string nodeName
		{
			get
			{
				// For a doctype, Name is the declared document name, for example svg in a DOCTYPE
				// svg declaration; the name property below returns the same value.
				return this.Name;
			}
		}

		public ushort nodeType
		{
			get
			{
				// This gives 10, the code shared by XmlNodeType.DocumentType and
				// DOCUMENT_TYPE_NODE.
				return (ushort)this.NodeType;
			}
		}

		public string nodeValue
		{
			get
			{
				return this.Value;
			}
			set
			{
				this.Value = value;
			}
		}

		public DOM.IDocument ownerDocument
		{
			get
			{
				return this.OwnerDocument as IDocument;
			}
		}

		public DOM.INode parentNode
		{
			get
			{
				return this.ParentNode as INode;
			}
		}

		public string prefix
		{
			get
			{
				return this.Prefix;
			}
			set
			{
				this.Prefix = value;
			}
		}

		public DOM.INode previousSibling
		{
			get
			{
				return this.PreviousSibling as INode;
			}
		}
		#endregion

		#region DocumentType Members

		public DOM.INamedNodeMap entities
		{
			get
			{
				// Each read makes a new CNamedNodeMap around System.Xml's entity map; notations
				// below works the same way.
				return new CNamedNodeMap(this.Entities);
			}
		}

		public string internalSubset
		{
			get
			{
				// This is the internal subset text exactly as it was given to the constructor.
				return InternalSubset;
			}
		}

		public string name
		{
			get
			{
				return this.Name;
			}
		}

		public DOM.INamedNodeMap notations
		{
			get
			{
				return new CNamedNodeMap(this.Notations);
			}
		}

		public string publicId
		{
			get
			{
				return this.PublicId;
			}
		}

		public string systemId
		{
			get
			{
				return this.SystemId;
			}
		}

		#endregion
	}
}
