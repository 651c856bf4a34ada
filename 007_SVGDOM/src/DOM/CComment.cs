/*
 * Wraps a comment node: the class derives from XmlComment and implements IComment by forwarding
 * each DOM member to the inherited System.Xml member of the same name, so DOM calls and System.Xml
 * calls act on one node. Tree methods cast their node arguments to XmlNode, which throws
 * InvalidCastException for an argument that is not one. They return results through the as
 * operator, so a result that does not implement INode comes back as null.
 */
using System;

namespace DOM
{
	public class CComment : System.Xml.XmlComment, IComment
	{
		public CComment(string comment, System.Xml.XmlDocument doc): base(comment, doc)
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
			// A comment carries no attribute collection, so Attributes can be null; that counts
			// as having no attributes.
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
				// Comments carry no attribute map, so the DOM view is null.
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
				// System.Xml names every comment #comment, so nodeName never holds the comment
				// text.
				return this.Name;
			}
		}

		public ushort nodeType
		{
			get
			{
				// This gives 8, because XmlNodeType.Comment and the DOM comment code share that
				// value.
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

		#region CharacterData Members

		public string data
		{
			get
			{
				// This is the comment text; nodeValue above reads and writes the same string.
				return this.Data;
			}
			set
			{
				this.Data = value;
			}
		}

		public ulong length
		{
			get
			{
				return (ulong)this.Length;
			}
		}

		public void appendData(string arg)
		{
			this.AppendData(arg);
		}

		public void deleteData(ulong offset, ulong count)
		{
			// The ulong DOM arguments are cast to int because XmlCharacterData takes int offsets
			// and counts; the other editing methods here do the same.
			this.DeleteData((int)offset, (int)count);
		}

		public void insertData(ulong offset, string arg)
		{
			this.InsertData((int)offset, arg);
		}

		public void replaceData(ulong offset, ulong count, string arg)
		{
			this.ReplaceData((int)offset, (int)count, arg);
		}

		public string substringData(ulong offset, ulong count)
		{
			return this.Substring((int)offset, (int)count);
		}

		#endregion
	}
}
