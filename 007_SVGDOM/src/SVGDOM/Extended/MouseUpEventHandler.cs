using System;
using System.Xml;
using System.Xml.Serialization;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Delegate for getting a mouse up.
	/// </summary>
	public delegate void MouseUpEventHandler(XmlElement sender,MouseEventArgsF evtArg);
}
