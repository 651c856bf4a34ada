using System;
using System.Xml;
using System.Xml.Serialization;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Delegate for getting a mouse click.
	/// </summary>
	public delegate void MouseClickEventHandler(XmlElement sender,MouseEventArgsF evtArg);
}
