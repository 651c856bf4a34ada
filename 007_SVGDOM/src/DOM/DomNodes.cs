using System.Xml;

namespace DOM
{
	/// <summary>
	/// Implements the XML DOM interface INamedNodeMap
	/// </summary>
	public class CNamedNodeMap : INamedNodeMap
	{
		/// <summary>
		/// Reference to underlying XmlNamedNodeMap
		/// </summary>
		private XmlNamedNodeMap xmlNamedNodeMap;
		/// <summary>
		/// Constructor for internal use only
		/// </summary>
		/// <param name="nodeMap">XmlNameNodeMap to use</param>
		public CNamedNodeMap(XmlNamedNodeMap nodeMap)
		{
			// Keeps the map it is given, not a copy, so every call reads and changes that live
			// XmlNamedNodeMap and sees changes made to it elsewhere.
			xmlNamedNodeMap = nodeMap;
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="name">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode getNamedItem(string name)
		{
			// Each call builds a new CNode around the result, so two lookups of the same item give
			// distinct wrappers. Compare the wrapped nodes, not the wrappers. When no item has that
			// name the result is null.
			XmlNode node = xmlNamedNodeMap.GetNamedItem(name);
			return node == null ? null : new CNode(node);
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="namespaceURI">as defined in SVG spec</param>
		/// <param name="localName">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode getNamedItemNS(string namespaceURI, string localName)
		{
			XmlNode node = xmlNamedNodeMap.GetNamedItem(localName, namespaceURI);
			return node == null ? null : new CNode(node);
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="index">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode item(ulong index)
		{
			// The ulong index is narrowed to int. In an unchecked build only the low 32 bits
			// remain, so 4294967297 reads item 1. An index outside 0..Count-1 gives null.
			XmlNode node = xmlNamedNodeMap.Item((int)index);
			return node == null ? null : new CNode(node);
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="name">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode removeNamedItem(string name)
		{
			// The result is null when no item has that name. The map shrinks by one only when a
			// match is found.
			XmlNode node = xmlNamedNodeMap.RemoveNamedItem(name);
			return node == null ? null : new CNode(node);
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="namespaceURI">as defined in SVG spec</param>
		/// <param name="localName">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode removeNamedItemNS(string namespaceURI, string localName)
		{
			XmlNode node = xmlNamedNodeMap.RemoveNamedItem(localName, namespaceURI);
			return node == null ? null : new CNode(node);
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="arg">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode setNamedItem(INode arg)
		{
			// arg must be a CNode, because its wrapped xmlNode is what goes into the map. Any
			// other INode implementation throws InvalidCastException here.
			return new CNode(xmlNamedNodeMap.SetNamedItem(((CNode)arg).xmlNode));
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="arg">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode setNamedItemNS(INode arg)
		{
			return new CNode(xmlNamedNodeMap.SetNamedItem(((CNode)arg).xmlNode));
		}
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public ulong length
		{
			get
			{
				// Count is never negative, so the conversion to ulong is exact.
				return (ulong) xmlNamedNodeMap.Count;
			}
		} 
	}

	/// <summary>
	/// Implements the XML DOM interface INodeList
	/// </summary>
	public class CNodeList : INodeList
	{
		/// <summary>
		/// Underlying XmlNodeList
		/// </summary>
		internal XmlNodeList xmlNodeList;
		/// <summary>
		/// Constructor
		/// </summary>
		public CNodeList(XmlNodeList nodeList)
		{
			// Stored as given, so item and length always reflect the current contents of
			// xmlNodeList.
			xmlNodeList = nodeList;
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="index">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode item(ulong index)
		{
			// The index is narrowed to int as in the map, and past the end the result is null.
			XmlNode node = xmlNodeList[(int)index];
			return node == null ? null : new CNode(node);
		}
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public ulong length
		{
			get
			{
				return (ulong) xmlNodeList.Count;
			}
		}
	}

	/// <summary>
	/// Implements the XML DOM interface INotation
	/// </summary>
	public class CNotation : CNode, 
		INotation 
	{
		public CNotation(XmlNotation notation) : base(notation)
		{
			xmlNode = notation;
		}
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public string publicId
		{
			get
			{
				// Relies on xmlNode holding the XmlNotation passed to the constructor. Any other
				// node stored there makes this cast throw InvalidCastException.
				return ((XmlNotation)xmlNode).PublicId;
			}
		}
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public string systemId
		{
			get
			{
				return ((XmlNotation)xmlNode).SystemId;
			}
		}
	}

	/// <summary>
	/// Implements the XML DOM interface IProcessingInstruction
	/// </summary>
	public class CProcessingInstruction : 
		XmlProcessingInstruction, 
		IProcessingInstruction 
	{
		#region CProcessingInstruction Methods
		/// <summary>
		/// Constructor for use by CDocument
		/// </summary>
		/// <param name="target">As defined in SVG spec</param>
		/// <param name="data">As defined in SVG spec</param>
		/// <param name="doc">Document that we will become a child of</param>
		public CProcessingInstruction(string target, string data, XmlDocument doc) : base(target, data, doc)
		{
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="newChild">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode appendChild(INode newChild)
		{
			// newChild must derive from XmlNode because it goes straight to AppendChild. Other
			// INode implementations throw InvalidCastException. The result is null unless the
			// added node also implements INode.
			return AppendChild((XmlNode)newChild) as INode;
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="deep">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode cloneNode(bool deep)
		{
			return CloneNode(deep) as INode;
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <returns>as defined in SVG spec</returns>
		public bool hasAttributes()
		{
			return Attributes != null && Attributes.Count > 0;
		} 
		/// <summary>
		/// DOM method
		/// </summary>
		/// <returns>as defined in SVG spec</returns>
		public bool hasChildNodes()
		{
			return HasChildNodes;
		} 
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="newChild">as defined in SVG spec</param>
		/// <param name="refChild">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode insertBefore(INode newChild, INode refChild)
		{
			// A null refChild passes through the cast, and XmlNode.InsertBefore then adds newChild
			// at the end of the child list.
			return InsertBefore((XmlNode)newChild, (XmlNode)refChild) as INode;
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="feature">as defined in SVG spec</param>
		/// <param name="version">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public bool isSupported(string feature, string version)
		{
			return Supports(feature, version);
		}

		/// <summary>
		/// DOM method
		/// </summary>
		public void normalize()
		{
			Normalize();
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="oldChild">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode removeChild(INode oldChild)
		{
			return RemoveChild((XmlNode)oldChild) as INode;
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="newChild">as defined in SVG spec</param>
    /// <param name="oldChild">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode replaceChild(INode newChild, INode oldChild)
		{
			return ReplaceChild((XmlNode)newChild, (XmlNode)oldChild) as INode;
		}
		#endregion
		#region CProcessingInstruction Properties
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public INamedNodeMap attributes
		{
			get
			{
				// The DOM gives attributes only to elements, so a processing instruction always
				// reports null here.
				return null;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public INodeList childNodes
		{
			get
			{
				return new CNodeList(ChildNodes);
			}
		} 
		/// <summary>
		/// DOM attribute
		/// </summary>
		public string data
		{
			get
			{
				return Data;
			}
			set
			{
				Data = value;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public INode firstChild
		{
			get
			{
				return FirstChild as INode;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public INode lastChild
		{
			get
			{
				return LastChild as INode;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public string localName
		{
			get
			{
				return LocalName;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public string namespaceURI
		{
			get
			{
				return NamespaceURI;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public INode nextSibling
		{
			get
			{
				return NextSibling as INode;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public string nodeName
		{
			get
			{
				// For a processing instruction XmlNode.Name is its target, so nodeName and target
				// always agree.
				return Name;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public ushort nodeType
		{
			get
			{
				// XmlNodeType values match the DOM node-type codes here. ProcessingInstruction is
				// 7 in both.
				return (ushort) NodeType;
			}
		} 
		/// <summary>
		/// DOM attribute
		/// </summary>
		public string nodeValue
		{
			get
			{
				// For a processing instruction Value and Data are the same content, so nodeValue
				// and data read and write one string.
				return Value;
			}
			set
			{
				Value = value;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public IDocument ownerDocument
		{
			get
			{
				// as yields null when the owning document does not implement IDocument, for
				// example a plain XmlDocument.
				return OwnerDocument as IDocument;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public INode parentNode
		{
			get
			{
				return ParentNode as INode;
			}
		} 
		/// <summary>
		/// DOM attribute
		/// </summary>
		public string prefix
		{
			get
			{
				return Prefix;
			}
			set
			{
				Prefix = value;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		/// <returns>defined in SVG spec</returns>
		public INode previousSibling
		{
			get
			{
				return PreviousSibling as INode;
			}
		}
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public string target
		{
			get
			{
				return Target;
			}
		}
		#endregion
	}

	/// <summary>
	/// Implements the XML DOM interface IText
	/// </summary>
	public class CText : 
		XmlText, 
		CharacterData,
		IText
	{
		/// <summary>
		/// Copies only the text and owner document of xmlText. The result is a new node with no
		/// parent, separate from xmlText, so edits to one do not show in the other.
		/// </summary>
		public CText(XmlText xmlText) : base(xmlText.Data, xmlText.OwnerDocument)
		{
		}
		/// <summary>
		/// The node belongs to doc but is not in its tree until a caller inserts it.
		/// </summary>
		public CText(string strData, XmlDocument doc) : base(strData, doc)
		{
		}
		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="newChild">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode appendChild(INode newChild)
		{
			return AppendChild((XmlNode)newChild) as INode;
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="arg">as defined in SVG spec</param>
		public void appendData(string arg)
		{
			AppendData(arg);
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="deep">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode cloneNode(bool deep)
		{
			return CloneNode(deep) as INode;
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="offset">as defined in SVG spec</param>
		/// <param name="count">as defined in SVG spec</param>
		public void deleteData(ulong offset, ulong count)
		{
			// offset and count are narrowed to int, like the list indexes, before XmlCharacterData
			// checks them against the length.
			DeleteData((int)offset, (int)count);
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <returns>as defined in SVG spec</returns>
		public bool hasAttributes()
		{
			return Attributes != null && Attributes.Count > 0;
		} 

		/// <summary>
		/// DOM method
		/// </summary>
		/// <returns>as defined in SVG spec</returns>
		public bool hasChildNodes()
		{
			return HasChildNodes;
		} 

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="newChild">as defined in SVG spec</param>
		/// <param name="refChild">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode insertBefore(INode newChild, INode refChild)
		{
			return InsertBefore((XmlNode)newChild, (XmlNode)refChild) as INode;
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="offset">as defined in SVG spec</param>
		/// <param name="arg">as defined in SVG spec</param>
		public void insertData(ulong offset, string arg)
		{
			InsertData((int)offset, arg);
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="feature">as defined in SVG spec</param>
		/// <param name="version">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public bool isSupported(string feature, string version)
		{
			return Supports(feature, version);
		}

		/// <summary>
		/// DOM method
		/// </summary>
		public void normalize()
		{
			Normalize();
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="oldChild">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode removeChild(INode oldChild)
		{
			return RemoveChild((XmlNode)oldChild) as INode;
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="newChild">as defined in SVG spec</param>
		/// <param name="oldChild">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public INode replaceChild(INode newChild, INode oldChild)
		{
			return ReplaceChild((XmlNode)newChild, (XmlNode)oldChild) as INode;
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="offset">as defined in SVG spec</param>
		/// <param name="count">as defined in SVG spec</param>
		/// <param name="arg">as defined in SVG spec</param>
		public void replaceData(ulong offset, ulong count, string arg)
		{
			ReplaceData((int)offset, (int)count, arg);
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="offset">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public IText splitText(ulong offset)
		{
			// SplitText leaves the first offset characters in this node and returns the new sibling
			// that holds the rest. Splitting "abcdef" at 2 leaves "ab" and returns "cdef".
			return SplitText((int)offset) as IText;
		}

		/// <summary>
		/// DOM method
		/// </summary>
		/// <param name="offset">as defined in SVG spec</param>
		/// <param name="count">as defined in SVG spec</param>
		/// <returns>as defined in SVG spec</returns>
		public string substringData(ulong offset, ulong count)
		{
			// If offset plus count runs past the end, Substring stops at the end. For "abcdef",
			// substringData(4, 10) gives "ef".
			return Substring((int)offset, (int)count);
		}

		#region CText properties
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public INamedNodeMap attributes
		{
			get
			{
				// Text nodes carry no attributes, as with processing instructions, so this is
				// always null.
				return null;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public INodeList childNodes
		{
			get
			{
				return new CNodeList(ChildNodes);
			}
		} 
		/// <summary>
		/// DOM attribute
		/// </summary>
		public string data
		{
			get
			{
				return Data;
			}
			set
			{
				Data = value;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public INode firstChild
		{
			get
			{
				return FirstChild as INode;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public INode lastChild
		{
			get
			{
				return LastChild as INode;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public ulong length
		{
			get
			{
				// Length counts UTF-16 chars of Data, so a character outside the Basic
				// Multilingual Plane counts as 2.
				return (ulong)Length;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public string localName
		{
			get
			{
				return LocalName;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public string namespaceURI
		{
			get
			{
				return NamespaceURI;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public INode nextSibling
		{
			get
			{
				return NextSibling as INode;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public string nodeName
		{
			get
			{
				// XmlText.Name is "#text" for every text node, which matches the DOM nodeName of a
				// text node.
				return Name;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public ushort nodeType
		{
			get
			{
				// Text is 3 both in XmlNodeType and in the DOM node-type codes.
				return (ushort)NodeType;
			}
		} 
		/// <summary>
		/// DOM attribute
		/// </summary>
		public string nodeValue
		{
			get
			{
				return Value;
			}
			set
			{
				Value = value;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public IDocument ownerDocument
		{
			get
			{
				return OwnerDocument as IDocument;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public INode parentNode
		{
			get
			{
				return ParentNode as INode;
			}
		} 
		/// <summary>
		/// DOM attribute
		/// </summary>
		public string prefix
		{
			get
			{
				return Prefix;
			}
			set
			{
				Prefix = value;
			}
		} 
		/// <summary>
		/// DOM read-only property
		/// </summary>
		public INode previousSibling
		{
			get
			{
				return PreviousSibling as INode;
			}
		}
		#endregion
	}
}
