/*
 * Presents a CDATA section through the DOM CDATASection interface by deriving from XmlCDataSection
 * and forwarding each DOM member to its System.Xml counterpart on the same object. The
 * CharacterData members take DOM-style ulong offsets and counts and narrow them to the int
 * parameters that XmlCharacterData expects. Tree operations cast their arguments to XmlNode and
 * return results through the as operator, which yields null for nodes that do not implement the
 * DOM interfaces.
 */
using System;

namespace DOM
{
	public class CCDATASection : System.Xml.XmlCDataSection, CDATASection
	{
		public CCDATASection(string data, System.Xml.XmlDocument doc): base(data, doc)
		{
		}
		#region IText Members

		public DOM.IText splitText(ulong offset)
		{
			return new CText(null);
		}

		#endregion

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
				// A CDATA section has no attribute map, so the DOM view is null.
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
				// For a CDATA section System.Xml reports the fixed name #cdata-section, not any
				// part of the text.
				return this.Name;
			}
		}

		public ushort nodeType
		{
			get
			{
				// XmlNodeType and the DOM codes agree from 1 to 12, so this gives 4, matching
				// CNode.CDATA_SECTION_NODE.
				return (ushort)this.NodeType;
			}
		}

		public string nodeValue
		{
			get
			{
				// nodeValue and data both address the section's text, so a write through one shows
				// through the other.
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
				// Length is a non-negative int, so widening it to ulong is exact.
				return (ulong)this.Length;
			}
		}

		public void appendData(string arg)
		{
			this.AppendData(arg);
		}

		public void deleteData(ulong offset, ulong count)
		{
			// Offset and count are narrowed from ulong to int before System.Xml sees them;
			// insertData, replaceData and substringData below use the same casts.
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
