/*
 * Holds any XmlNode and presents it through the DOM INode interface by delegation rather than
 * inheritance, as CEntity does for entities. Edits and navigation getters wrap each System.Xml
 * result in a fresh CNode, so two reads of the same child give different wrapper objects. Node
 * arguments must themselves be CNode instances, whose held xmlNode is what System.Xml receives.
 * ownerDocument is the one getter that returns the System.Xml owner through the as operator
 * instead of wrapping it.
 */
using System;

namespace DOM
{
	public class CNode : INode
	{
		// Constants 
		public static ushort ELEMENT_NODE = 1;
		/// <summary>
		/// These codes equal the XmlNodeType values of the same kinds, which is why nodeType can
		/// cast directly.
		/// </summary>
		public static ushort ATTRIBUTE_NODE = 2;
		public static ushort TEXT_NODE = 3;
		public static ushort CDATA_SECTION_NODE = 4;
		public static ushort ENTITY_REFERENCE_NODE = 5;
		public static ushort ENTITY_NODE = 6;
		public static ushort PROCESSING_INSTRUCTION_NODE = 7;
		public static ushort COMMENT_NODE = 8;
		public static ushort DOCUMENT_NODE = 9;
		public static ushort DOCUMENT_TYPE_NODE = 10;
		public static ushort DOCUMENT_FRAGMENT_NODE = 11;
		public static ushort NOTATION_NODE = 12;

		/// <summary>
		/// This is the wrapped node. CEntity reads it back as XmlEntity, and the edit methods read
		/// it from their CNode arguments.
		/// </summary>
		internal System.Xml.XmlNode xmlNode;

		public CNode(System.Xml.XmlNode node)
		{
			xmlNode = node;
		}

		#region INode Members

		public DOM.INode appendChild(DOM.INode newChild)
		{
			// Any INode that is not a CNode, such as a CElement, throws InvalidCastException at
			// this cast; the same holds for the other edit methods.
			return new CNode(xmlNode.AppendChild(((CNode)newChild).xmlNode));
		}

		public DOM.INode cloneNode(bool deep)
		{
			return new CNode(xmlNode.CloneNode(deep));
		}

		public bool hasAttributes()
		{
			// Attributes is null for non-element nodes, so text, comment and similar nodes give false.
			return (xmlNode.Attributes != null && xmlNode.Attributes.Count > 0);
		}

		public bool hasChildNodes()
		{
			return xmlNode.HasChildNodes;
		}

		public DOM.INode insertBefore(DOM.INode newChild, DOM.INode refChild)
		{
			// A null refChild means "append".
			return new CNode(xmlNode.InsertBefore(((CNode)newChild).xmlNode,
				refChild == null ? null : ((CNode)refChild).xmlNode));
		}

		public bool isSupported(string feature, string version)
		{
			return xmlNode.Supports(feature, version);
		}

		public void normalize()
		{
			xmlNode.Normalize();
		}

		public DOM.INode removeChild(DOM.INode oldChild)
		{
			return new CNode(xmlNode.RemoveChild(((CNode)oldChild).xmlNode));

		}

		public DOM.INode replaceChild(DOM.INode newChild, DOM.INode oldChild)
		{
			return new CNode(
				xmlNode.ReplaceChild(((CNode)newChild).xmlNode, ((CNode)oldChild).xmlNode));
		}

		public DOM.INamedNodeMap attributes
		{
			get
			{
				// Non-element nodes have a null Attributes, which is handed to CNamedNodeMap as it
				// is.
				return new CNamedNodeMap(xmlNode.Attributes);
			}
		}

		public DOM.INodeList childNodes
		{
			get
			{
				return new CNodeList(xmlNode.ChildNodes);
			}
		}

		public DOM.INode firstChild
		{
			get
			{
				// Returns null when there is no child. The same goes for the other navigation getters.
				return xmlNode.FirstChild == null ? null : new CNode(xmlNode.FirstChild);
			}
		}

		public DOM.INode lastChild
		{
			get
			{
				return xmlNode.LastChild == null ? null : new CNode(xmlNode.LastChild);
			}
		}

		public string localName
		{
			get
			{
				return xmlNode.LocalName;
			}
		}

		public string namespaceURI
		{
			get
			{
				return xmlNode.NamespaceURI;
			}
		}

		public DOM.INode nextSibling
		{
			get
			{
				return xmlNode.NextSibling == null ? null : new DOM.CNode(xmlNode.NextSibling);
			}
		}

		public string nodeName
		{
			get
			{
				return xmlNode.Name;
			}
		}

		public ushort nodeType
		{
			get
			{
				return (ushort)xmlNode.NodeType;
			}
		}

		public string nodeValue
		{
			get
			{
				return xmlNode.Value;
			}
			set
			{
				xmlNode.Value = value;
			}
		}

		public DOM.IDocument ownerDocument
		{
			get
			{
				// This does not wrap the owner: it returns the owner only when that owner
				// implements IDocument, as a CDocument does, and null otherwise.
				return xmlNode.OwnerDocument as DOM.IDocument;
			}
		}

		public DOM.INode parentNode
		{
			get
			{
				return xmlNode.ParentNode == null ? null : new CNode(xmlNode.ParentNode) ;
			}
		}

		public string prefix
		{
			get
			{
				return xmlNode.Prefix ;
			}
			set
			{
				xmlNode.Prefix = value;
			}
		}

		public DOM.INode previousSibling
		{
			get
			{
				return xmlNode.PreviousSibling == null ? null : new CNode(xmlNode.PreviousSibling);
			}
		}

		#endregion
	}
}
