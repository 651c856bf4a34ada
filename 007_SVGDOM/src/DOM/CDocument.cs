/*
 * Makes the document the root of the DOM wrapper tree. The Document-region create methods build
 * wrapper nodes owned by this document but not yet attached; each must be inserted with
 * appendChild or insertBefore to join the tree. Lookups and edits forward to the XmlDocument base
 * and hand results back through the as operator. Any node that is not a DOM wrapper, such as an
 * attribute made by the base class's own CreateAttribute, therefore comes back as null.
 */
using System;

namespace DOM
{
	/// <summary>
	/// Document that adds DOM-style methods on top of XmlDocument. Its implementation is a
	/// CDOMImplementation, and the elements and text nodes it creates are CElement and CText.
	/// </summary>
	public class CDocument : System.Xml.XmlDocument, IDocument
	{
		/// <summary>
		/// Passing the implementation to the base constructor is what makes the implementation
		/// property return a CDOMImplementation.
		/// </summary>
		public CDocument() : base(new CDOMImplementation())
		{
		}

		/// <summary>
		/// System.Xml routes its string-based CreateElement overloads through this method, so
		/// elements made that way are CElements and survive the as IElement casts below.
		/// </summary>
		public override System.Xml.XmlElement CreateElement(string prefix, string localName, string namespaceURI)
		{
			return new CElement(prefix, localName, namespaceURI, this);
		}

		/// <summary>
		/// Text nodes made through CreateTextNode are CText for the same reason.
		/// </summary>
		public override System.Xml.XmlText CreateTextNode(string text)
		{
			return new CText(text, this);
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
			// A document has no attribute collection, so Attributes is null here and this
			// returns false.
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
				// A document has no attribute map, so the DOM view is null.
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
				return this.Name;
			}
		}

		public ushort nodeType
		{
			get
			{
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
				// System.Xml reports no owner document for a document node itself, so this is
				// null.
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

		#region Document Members

		public DOM.DocumentType doctype
		{
			get
			{
				return this.DocumentType as DOM.DocumentType;
			}
		}

		public DOM.IElement documentElement
		{
			get
			{
				// This is null while the document has no root element, for example right after
				// construction.
				return this.DocumentElement as IElement;
			}
		}

		public DOM.IDOMImplementation implementation
		{
			get
			{
				return this.Implementation as IDOMImplementation;
			}
		}

		public DOM.Attr createAttribute(string name)
		{
			// The document's own Prefix and NamespaceURI are passed, and the given name is used
			// whole as the local name.
			return new CAttr(this.Prefix, name, this.NamespaceURI, this);
		}

		public DOM.Attr createAttributeNS(string namespaceURI, string qualifiedName)
		{
			return new CAttr(this.Prefix, qualifiedName, namespaceURI, this);
		}

		public DOM.CDATASection createCDATASection(string data)
		{
			return new CCDATASection(data, this);
		}

		public DOM.IComment createComment(string data)
		{
			return new CComment(data, this);
		}

		public DOM.IDocumentFragment createDocumentFragment()
		{
			return new CDocumentFragment(this);
		}

		public DOM.IElement createElement(string tagName)
		{
			// The call lands in the CreateElement override above, so the result is a CElement.
			return this.CreateElement(this.Prefix, tagName, this.NamespaceURI) as IElement;
		}

		public DOM.IElement createElementNS(string namespaceURI, string qualifiedName)
		{
			// The built-in CreateElement splits any "prefix:" itself and calls the override above,
			// which returns a CElement.
			return this.CreateElement(qualifiedName, namespaceURI) as IElement;
		}

		public DOM.IEntityReference createEntityReference(string name)
		{
			return new CEntityReference(name, this);
		}

		public DOM.IProcessingInstruction createProcessingInstruction(string target, string data)
		{
			return new CProcessingInstruction(target, data, this);
		}

		public DOM.IText createTextNode(string data)
		{
			// This builds a CText directly instead of going through CreateTextNode; both paths
			// give the same type.
			return new CText(data,this);
		}

		public DOM.IElement getElementById(string elementId)
		{
			// System.Xml finds elements by ID only through attributes declared as ID type in a
			// DTD, so without such a declaration this returns null.
			return this.GetElementById(elementId) as IElement;
		}

		public DOM.INodeList getElementsByTagName(string tagname)
		{
			// The XmlNodeList from System.Xml is wrapped in CNodeList, as in the NS variant below.
			return new CNodeList(this.GetElementsByTagName(tagname));
		}

		public DOM.INodeList getElementsByTagNameNS(string namespaceURI, string localName)
		{
			// System.Xml takes the local name first and the namespace second, the reverse of the
			// DOM argument order.
			return new CNodeList(this.GetElementsByTagName(localName, namespaceURI));
		}

		public DOM.INode importNode(DOM.INode importedNode, bool deep)
		{
			// The imported copy belongs to this document but has no parent until it is inserted.
			return this.ImportNode((System.Xml.XmlNode)importedNode, deep) as INode;
		}

		#endregion
	}
}
