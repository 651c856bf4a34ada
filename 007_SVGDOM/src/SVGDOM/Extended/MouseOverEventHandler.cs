using System;
using System.Xml;
using System.Xml.Serialization;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Delegate for getting a mouse over event.
	/// </summary>
	public delegate void MouseOverEventHandler(XmlElement sender,MouseEventArgsF evtArg);
}
