using System;
using System.Xml;
using System.Xml.Serialization;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Delegate for getting a mouse move.
	/// </summary>
	public delegate void MouseMoveEventHandler(XmlElement sender,MouseEventArgsF evtArg);
}
