using System.Xml;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Summary description for DocumentContentChanged.
	/// </summary>
	public delegate void DocumentContentChangedEventHandler(XmlNode node);

}
