using System;
using System.Xml;
using System.Xml.Serialization;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Delegate for getting a mouse out.
	/// </summary>
	public delegate void MouseOutEventHandler(XmlElement sender,MouseEventArgsF evtArg);
}
