/*
 * Makes XmlElement usable through the DOM IElement interface: each DOM member forwards to the
 * inherited System.Xml member on the same element, and attribute maps and node lists are wrapped
 * in CNamedNodeMap and CNodeList. CDocument's CreateElement override constructs this class, so
 * elements that document creates are CElements. Namespace-aware DOM methods reorder their
 * arguments into System.Xml's local-name-first order. Nodes are returned through the as operator,
 * so a node that is not a DOM wrapper comes back as null.
 */
using System;

namespace DOM
{
	public class CElement : System.Xml.XmlElement, IElement
	{
	
		public CElement(string prefix, 
			string localName, string namespaceURI, System.Xml.XmlDocument doc)  
			: base(prefix, localName, namespaceURI, doc)
		{
		}

		#region INode Members

		public DOM.INamedNodeMap attributes
		{
			get
			{
				// Elements always have an attribute collection in System.Xml, so unlike the other
				// node classes this never returns null.
				return new CNamedNodeMap(this.Attributes);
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
			// No null check is needed because an element's Attributes collection always exists.
			return this.Attributes.Count > 0;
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

		#endregion

		#region Element Members

		public string getAttribute(string name)
		{
			// This returns an empty string, not null, when the attribute is missing; use
			// hasAttribute to tell the two cases apart.
			return this.GetAttribute(name);
		}

		public DOM.Attr getAttributeNode(string name)
		{
			// Only attributes that implement Attr, such as the CAttr nodes from
			// CDocument.createAttribute, come back; any other attribute node yields null.
			return this.GetAttributeNode (name) as Attr;
		}

		public DOM.Attr getAttributeNodeNS(string namespaceURI, string localName)
		{
			// The DOM order is namespace, then local name; System.Xml takes the local name first,
			// so the arguments are swapped here and in the other NS methods.
			return this.GetAttributeNode(localName, namespaceURI) as Attr;
		}

		public string getAttributeNS(string namespaceURI, string localName)
		{
			return this.GetAttribute(localName, namespaceURI);
		}

		public DOM.INodeList getElementsByTagName(string name)
		{
			return new CNodeList(this.GetElementsByTagName(name));
		}

		public DOM.INodeList getElementsByTagNameNS(string namespaceURI, string localName)
		{
			return new CNodeList(this.GetElementsByTagName(localName, namespaceURI));
		}

		public bool hasAttribute(string name)
		{
			return this.HasAttribute(name);
		}

		public bool hasAttributeNS(string namespaceURI, string localName)
		{
			return this.HasAttribute(localName, namespaceURI);
		}

		public void removeAttribute(string name)
		{
			this.RemoveAttribute(name);
		}

		public DOM.Attr removeAttributeNode(DOM.Attr oldAttr)
		{
			return this.RemoveAttributeNode(oldAttr as System.Xml.XmlAttribute) as Attr;
		}

		public void removeAttributeNS(string namespaceURI, string localName)
		{
			this.RemoveAttribute(localName, namespaceURI);
		}

		public void setAttribute(string name, string value)
		{
			this.SetAttribute(name, value);
		}

		public DOM.Attr setAttributeNode(DOM.Attr newAttr)
		{
			return this.SetAttributeNode((System.Xml.XmlAttribute)newAttr) as Attr;
		}

		public DOM.Attr setAttributeNodeNS(DOM.Attr newAttr)
		{
			// This uses the same System.Xml call as setAttributeNode, so both variants behave
			// alike and return the replaced attribute, if any.
			return this.SetAttributeNode((System.Xml.XmlAttribute)newAttr) as Attr;
		}

		public void setAttributeNS(string namespaceURI, string qualifiedName,
			string value)
		{
			// Any exception in this block is caught and dropped, including the one from a null
			// qualifiedName, so callers get no sign that the set failed.
			try
			{
				// Everything after the first colon is kept as the local name: for xlink:href the
				// index is 5 and href is passed on. A leading colon gives index 0 and leaves the
				// name whole, and no colon gives -1.
				int index = qualifiedName.IndexOf(':');
				if (index > 0)
				{
					qualifiedName = qualifiedName.Substring(index+1);
				}
				
				// The attribute is found or created by local name and namespace, so the prefix
				// removed above plays no part.
				this.SetAttribute(qualifiedName,
					namespaceURI, value);
			}
			catch (Exception)
			{
			}
			return;
		}

		public string tagName
		{
			get
			{
				return this.Name;
			}
		}

		#endregion
	}
}
