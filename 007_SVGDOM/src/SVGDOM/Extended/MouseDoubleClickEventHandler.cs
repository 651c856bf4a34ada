using System;
using System.Xml;
using System.Xml.Serialization;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Delegate for getting a mouse double click.
	/// </summary>
	public delegate void MouseDoubleClickEventHandler(XmlElement sender,MouseEventArgsF evtArg);
}
