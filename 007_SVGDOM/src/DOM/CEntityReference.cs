/*
 * Adapts XmlEntityReference to the DOM IEntityReference interface by forwarding each DOM member to
 * the inherited System.Xml member on the same node. CDocument.createEntityReference constructs it
 * from the entity name. Node arguments are cast to XmlNode, and results come back through the as
 * operator, so nodes that are not DOM wrappers return as null.
 */
using System;

namespace DOM
{
	public class CEntityReference : System.Xml.XmlEntityReference, IEntityReference
	{
		public CEntityReference(string name, System.Xml.XmlDocument doc)
			: base (name, doc)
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
			// Entity references carry no attribute collection, so Attributes can be null.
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
				// Entity references have no attribute map, so the DOM view is null.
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
				// This is the entity name without the ampersand and semicolon, for example amp for
				// the reference &amp;.
				return this.Name;
			}
		}

		public ushort nodeType
		{
			get
			{
				// This gives 5, the code shared for entity references.
				return (ushort)this.NodeType;
			}
		}

		public string nodeValue
		{
			get
			{
				// System.Xml gives an entity reference no value of its own, so this reads null;
				// any expanded content is held in the child nodes.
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
	}
}
