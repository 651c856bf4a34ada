/*
 * Exposes an XML attribute through the DOM Attr interface by deriving from XmlAttribute and
 * forwarding each lowercase DOM member to the matching System.Xml member of the same object. Node
 * arguments are cast to XmlNode, so an argument that is not one throws InvalidCastException.
 * Results come back through the as operator, so a node that does not implement the DOM interface
 * is returned as null.
 */
using System;

namespace DOM
{
	public class CAttr : System.Xml.XmlAttribute, Attr
	{
		public CAttr(string prefix, string localName, string namespaceURI, System.Xml.XmlDocument doc): base(prefix, localName, namespaceURI, doc)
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
			// Attributes is null on node types that carry no attribute collection, so that case
			// reports false.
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
				// An attribute has no attribute map of its own, so the DOM view is always null.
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

		public string name
		{
			get
			{
				// This is the qualified name: for xlink:href it gives xlink:href, while localName
				// gives href. nodeName returns the same value.
				return this.Name;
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
				// XmlNodeType values 1 to 12 match the DOM node type codes, so the cast gives 2
				// here, the same as CNode.ATTRIBUTE_NODE.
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

		public DOM.IElement ownerElement
		{
			get
			{
				// This is null when the attribute is not attached to an element, and also when the
				// owning element is not an IElement.
				return OwnerElement as IElement;
			}
		}

		public DOM.INode parentNode
		{
			get
			{
				// System.Xml gives attributes no parent, so use ownerElement to reach the element
				// that carries this attribute.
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

		public bool specified
		{
			get
			{
				return Specified;
			}
		}

		public string value
		{
			get
			{
				// value and nodeValue read and write the same Value, so a change made through one
				// is seen through the other.
				return this.Value;
			}
			set
			{
				this.Value = value;
			}
		}
		#endregion
	}
}
