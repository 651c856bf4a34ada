using System;
using System.Xml;
using System.Xml.Serialization;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Delegate for getting a mouse down.
	/// </summary>
	public delegate void MouseDownEventHandler(XmlElement sender,MouseEventArgsF evtArg);
}
