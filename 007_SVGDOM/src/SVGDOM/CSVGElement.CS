using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Drawing;
using System.Drawing.Text;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Xml;

using SVGDOM;
using DOM;


using SVGDOM.Extended;


using SVGDOM.Internal;


namespace SVGDOM
{
	public class CSVGElement : CElement, ISvgElement, IXmlNode, IXmlElement, IDisposable, ICssStyleDeclaration
	{
		public CSVGElement(string prefix, string localName, string namespaceURI, XmlDocument doc) : base(prefix, localName, namespaceURI, doc)
		{
			this._id = "";
			ISvgDocument svgdoc = doc as ISvgDocument;
			if (svgdoc != null)
			{
				this._ownerSVGElement = svgdoc.rootElement;
			}
		}

		internal void AddEvent(string functionName, ref StringCollection eventList)
		{
			functionName = functionName.Replace(";", "");
			functionName = functionName.Trim();
			if (eventList == null)
			{
				eventList = new StringCollection();
			}
			eventList.Add(functionName);
		}

		public void addEventListener(string eventName, string function, bool unk)
		{
			function = function.Trim();
			function += "(evt)";
			if (eventName != null)
			{
				if (!(eventName == "load"))
				{
					if (!(eventName == "click"))
					{
						if (!(eventName == "mousedown"))
						{
							if (!(eventName == "mouseup"))
							{
								if (!(eventName == "mouseover"))
								{
									if (!(eventName == "mousemove"))
									{
										if (!(eventName == "mouseout"))
										{
											if (eventName == "activate")
											{
												this.AddEvent(function, ref this._activateEvent);
											}
										}
										else
										{
											this.AddEvent(function, ref this._mouseoutEvent);
										}
									}
									else
									{
										this.AddEvent(function, ref this._mousemoveEvent);
									}
								}
								else
								{
									this.AddEvent(function, ref this._mouseoverEvent);
								}
							}
							else
							{
								this.AddEvent(function, ref this._mouseupEvent);
							}
						}
						else
						{
							this.AddEvent(function, ref this._mousedownEvent);
						}
					}
					else
					{
						AddEvent(function, ref this._clickEvent);
					}
				}
				else
				{
					this.AddEvent(function, ref this._onloadEvent);
				}
			}
		}

		public virtual void Dispose()
		{
		}

		protected void Draw(XmlNode parentNode, Graphics g)
		{
			foreach (XmlNode childNode in parentNode.ChildNodes)
			{
				this.DrawChildNode(childNode, g);
			}
		}

		protected void DrawChildNode(XmlNode node, Graphics g)
		{
			ISvgQuickStylable stylable = node as ISvgQuickStylable;
			if (stylable != null)
			{
				object value = stylable.GetProperty(cssPropertyType.CSS_PROPERTY_COLOR);
				if (value != null)
				{
					CSVGStylableObject.runtimeCurrentColor = (Color) value;
				}
			}
			CSVGElement sVGElem = node as CSVGElement;
			if (sVGElem != null)
			{
				sVGElem.OnDraw(g);
			}
			else if (node.NodeType == XmlNodeType.EntityReference)
			{
				this.Draw(node, g);
			}
		}

		protected virtual void FireStringEvent(object sender, StringCollection eventString)
		{
			if ((eventString != null) && (eventString.Count != 0))
			{
				((CSVGSVGElement) this.OwnerDocument.DocumentElement).FireStringEvent(sender, eventString);
			}
		}

		internal virtual bool GetRuntimeProperty(string propertyName, ref string propertyValue)
		{
			return false;
		}

		internal virtual SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			SVGResult result;
			try
			{
				if (attrName != null)
				{
					if (!(attrName == "id"))
					{
						if (!(attrName == "onload"))
						{
							if (!(attrName == "onfocusin"))
							{
								if (!(attrName == "onfocusout"))
								{
									if (!(attrName == "onclick"))
									{
										if (!(attrName == "onmousedown"))
										{
											if (!(attrName == "onmouseup"))
											{
												if (!(attrName == "onmouseover"))
												{
													if (!(attrName == "onmousemove"))
													{
														if (!(attrName == "onmouseout"))
														{
															if (attrName != "onactivate")
															{
																return SVGResult.BadSVG;
															}
															this.AddEvent(attrValue, ref this._activateEvent);
														}
														else
														{
															this.AddEvent(attrValue, ref this._mouseoutEvent);
														}
													}
													else
													{
														this.AddEvent(attrValue, ref this._mousemoveEvent);
													}
												}
												else
												{
													this.AddEvent(attrValue, ref this._mouseoverEvent);
												}
											}
											else
											{
												this.AddEvent(attrValue, ref this._mouseupEvent);
											}
										}
										else
										{
											this.AddEvent(attrValue, ref this._mousedownEvent);
										}
									}
									else
									{
										this.AddEvent(attrValue, ref this._clickEvent);
									}
								}
								else
								{
									this.AddEvent(attrValue, ref this._focusoutEvent);
								}
							}
							else
							{
								this.AddEvent(attrValue, ref this._focusinEvent);
							}
						}
						else
						{
							this.AddEvent(attrValue, ref this._onloadEvent);
						}
					}
					else
					{
						this._id = attrValue;
						if ((this._id.Length > 0) && !((CSVGDocument) base.OwnerDocument).elementIdHashTable.ContainsKey(this._id))
						{
							((CSVGDocument) base.OwnerDocument).elementIdHashTable.Add(this._id, this);
						}
					}
					return SVGResult.OK;
				}
				return SVGResult.BadSVG;
			}
			catch (Exception exception)
			{
				this.LastException = exception;
				result = SVGResult.Exception;
			}
			return result;
		}

		internal virtual bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			if ((attributeName == "id") && (this.Id.Length > 0))
			{
				if (((CSVGDocument) base.OwnerDocument).elementIdHashTable.ContainsKey(this._id))
				{
					((CSVGDocument) base.OwnerDocument).elementIdHashTable.Remove(this._id);
				}
				this._id = attributeValue;
				if (!((CSVGDocument) base.OwnerDocument).elementIdHashTable.ContainsKey(this._id))
				{
					((CSVGDocument) base.OwnerDocument).elementIdHashTable.Add(this._id, this);
				}
			}
			((CSVGDocument) base.OwnerDocument).dirtyElementList.Add(this);
			return true;
		}

		internal virtual void OnDraw(Graphics g)
		{
		}

		public void preventDefault()
		{
		}

		public void removeEventListener(string eventName, string function, bool unk)
		{
			function = function.Trim();
			function += "(evt)";
			if (eventName != null)
			{
				if (!(eventName == "load"))
				{
					if (!(eventName == "click"))
					{
						if (!(eventName == "mousedown"))
						{
							if (!(eventName == "mouseup"))
							{
								if (!(eventName == "mouseover"))
								{
									if (!(eventName == "mousemove"))
									{
										if (!(eventName == "mouseout"))
										{
											if (eventName == "activate")
											{
												this._activateEvent.Remove(function);
											}
										}
										else
										{
											this._mouseoutEvent.Remove(function);
										}
									}
									else
									{
										this._mousemoveEvent.Remove(function);
									}
								}
								else
								{
									this._mouseoverEvent.Remove(function);
								}
							}
							else
							{
								this._mouseupEvent.Remove(function);
							}
						}
						else
						{
							this._mousedownEvent.Remove(function);
						}
					}
					else
					{
						this._clickEvent.Remove(function);
					}
				}
				else
				{
					this._onloadEvent.Remove(function);
				}
			}
		}

		internal virtual void Reset()
		{
			this.FireStringEvent(this, this._onloadEvent);
		}

		internal void SetOwnerSVGSVGElement(ISvgSvgElement owner)
		{
			this._ownerSVGElement = owner;
		}

		public void stopPropagation()
		{
			((CSVGVisibleShape) this).BubbleEvents = false;
		}

		XmlNodeList IXmlNode.SelectNodes(string xpath)
		{
			return this.SelectNodes(xpath);
		}

		XmlNodeList IXmlNode.SelectNodes(string xpath, XmlNamespaceManager nsmgr)
		{
			return this.SelectNodes(xpath, nsmgr);
		}

		XmlNode IXmlNode.SelectSingleNode(string xpath)
		{
			return this.SelectSingleNode(xpath);
		}

		XmlNode IXmlNode.SelectSingleNode(string xpath, XmlNamespaceManager nsmgr)
		{
			return this.SelectSingleNode(xpath, nsmgr);
		}
		internal XmlNode ShadowDomParentNode
		{
			get
			{
				return this._shadowDOMParentNode;
			}
			set
			{
				this._shadowDOMParentNode = value;
			}
		}
		public string Id
		{
			get
			{
				return this._id;
			}
			set
			{
				this._id = value;
			}
		}

		public string id
		{
			get
			{
				return this.Id;
			}
			set
			{
				this.Id = value;
			}
		}

		public string styleString
		{
			get
			{
				return this.GetAttribute("style");
			}
			set
			{
				this.SetAttribute("style", value);
			}
		}

		/// <summary>
		/// Sets the owner's viewBox to this element's bounding box, as a link to #id does.
		/// </summary>
		public void scrollIntoView()
		{
			CSVGLocatableObject locObj = this as CSVGLocatableObject;
			if ((locObj != null) && (OwnerSVGElement != null))
			{
				ISvgRect bbRect = locObj.getBBox();
				OwnerSVGElement.viewBox.animVal.x = bbRect.x;
				OwnerSVGElement.viewBox.animVal.y = bbRect.y;
				OwnerSVGElement.viewBox.animVal.width = bbRect.width;
				OwnerSVGElement.viewBox.animVal.height = bbRect.height;
			}
		}

		public string Xmlbase
		{
			get
			{
				return this._xmlbase;
			}
			set
			{
				this._xmlbase = value;
			}
		}

		public ISvgSvgElement OwnerSVGElement
		{
			get
			{
				return this._ownerSVGElement;
			}
		}

		public ISvgElement ViewportElement
		{
			get
			{
				return null;
			}
		}


		public ICssStyleDeclaration Style
		{
			get
			{
				return this;
			}
		}

		public string cssText
		{
			get
			{
				return this.GetAttribute("style");
			}
			set
			{
				this.LoadValueOnNodeChange("style", value);
			}
		}

		public string getPropertyValue(string propertyName)
		{
			cssPropertyType type1 = CSVGStylableObject.CSSProperyTypeFromString(propertyName);
			if (type1 == cssPropertyType.CSS_PROPERTY_UNSPECIFIED)
			{
				return "";
			}
			return ((CSVGStylableObject) this).GetCSSProperty(type1).ToString();
		}

		public string removeProperty(string propertyName)
		{
			((CSVGStylableObject) this).RemoveCSSProperty(propertyName);
			return "";
		}

		public void setProperty(string propertyName, string value, string priority)
		{
			((CSVGStylableObject) this).LoadCSSValueOnNodeChange(propertyName, value);
			((CSVGDocument) base.OwnerDocument).dirtyElementList.Add(this);
		}

		public override XmlAttribute GetAttributeNode(string localName, string namespaceURI)
		{
			XmlAttribute attr = base.GetAttributeNode(localName, namespaceURI);
			if (attr != null)
			{
				return attr;
			}
			return base.GetAttributeNode(localName);
		}

		public override void SetAttribute(string name, string value)
		{
			if (!base.HasAttribute(name))
			{
				base.SetAttribute(name, value);
			}
			base.SetAttribute(name, value);
		}

		public override string SetAttribute(string localName, string namespaceURI, string value)
		{
			if (!base.HasAttribute(localName))
			{
				base.SetAttribute(localName, namespaceURI, value);
			}
			return base.SetAttribute(localName, namespaceURI, value);
		}

		public override XmlNode ParentNode
		{
			get
			{
				if (this._shadowDOMParentNode != null)
				{
					return this._shadowDOMParentNode;
				}
				return base.ParentNode;
			}
		}

		public override XmlNode AppendChild(XmlNode newChild)
		{
			return (base.AppendChild(newChild) as CSVGElement);
		}

		public override XmlNode InsertAfter(XmlNode newChild, XmlNode refChild)
		{
			CSVGElement elem = base.InsertAfter(newChild, refChild) as CSVGElement;
			if (elem != null)
			{
				elem.Reset();
			}
			return elem;
		}

		public override XmlNode InsertBefore(XmlNode newChild, XmlNode refChild)
		{
			CSVGElement elem = base.InsertBefore(newChild, refChild) as CSVGElement;
			if (elem != null)
			{
				elem.Reset();
			}
			return elem;
		}

		public override XmlNode ReplaceChild(XmlNode newChild, XmlNode oldChild)
		{
			if ((newChild == null) || (oldChild == null))
			{
				return null;
			}
			if ((((CSVGElement) oldChild).Id != null) && (((CSVGElement) oldChild).Id.Length > 0))
			{
				((CSVGDocument) base.OwnerDocument).elementIdHashTable.Remove(((CSVGElement) oldChild).Id);
			}
			if ((((CSVGElement) newChild).Id != null) && (((CSVGElement) newChild).Id.Length > 0))
			{
				((CSVGDocument) base.OwnerDocument).elementIdHashTable.Add(((CSVGElement) newChild).Id, newChild);
			}
			return base.ReplaceChild(newChild, oldChild);
		}

		public override string InnerText
		{
			get
			{
				return base.InnerText;
			}
			set
			{
				((CSVGDocument) base.OwnerDocument).dirtyElementList.Add(this);
				base.InnerText = value;
				((CSVGDocument) base.OwnerDocument).OnDocumentContentChanged(this);
			}
		}

		bool IXmlElement.IsEmpty
		{
			get
			{
				return base.IsEmpty;
			}
			set
			{
				base.IsEmpty = value;
			}
		}

		protected StringCollection _activateEvent;
		protected StringCollection _clickEvent;
		protected StringCollection _focusinEvent;
		protected StringCollection _focusoutEvent;
		protected StringCollection _mousedownEvent;
		protected StringCollection _mousemoveEvent;
		protected StringCollection _mouseoutEvent;
		protected StringCollection _mouseoverEvent;
		protected StringCollection _mouseupEvent;
		protected StringCollection _onloadEvent;
		internal XmlNode _shadowDOMParentNode;
		public Exception LastException;
		public static object ObjectInError = null;
		protected string _id;
		private string _xmlbase;
		protected ISvgSvgElement _ownerSVGElement;
	}

}
