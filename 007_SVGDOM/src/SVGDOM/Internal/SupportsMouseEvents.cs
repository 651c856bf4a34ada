using System.Drawing;

using SVGVIEW;

namespace SVGDOM.Internal
{
	/// <summary>
	/// Implement this for a mouse event delegate.
	/// </summary>
	internal interface SupportsMouseEvents
	{
		#region Methods

		/// <summary>
		/// Called by MouseClick event.
		/// </summary>
		/// <param name="pt">Point the mouse moved to.</param>
		/// <param name="evtArgs">Mouse event arguments</param>
		System.Xml.XmlNode InternalMouseClick( PointF pt, MouseEventArgsF evtArgs );

		/// <summary>
		/// Called by MouseDoubleClick event
		/// </summary>
		/// <param name="pt">Point the mouse doubleclicked at</param>
		/// <param name="evtArgs">Mouse event arguments</param>
		System.Xml.XmlNode InternalMouseDoubleClick( PointF pt, MouseEventArgsF evtArgs );

		/// <summary>
		/// Called by MouseDown event
		/// </summary>
		/// <param name="pt">Point the mouse moved to.</param>
		/// <param name="evtArgs">Mouse event arguments</param>
		System.Xml.XmlNode InternalMouseDown( PointF pt, MouseEventArgsF evtArgs );

		/// <summary>
		/// Called by MouseMove event
		/// </summary>
		/// <param name="pt">Point the mouse moved to.</param>
		/// <param name="evtArgs">Mouse event arguments</param>
		System.Xml.XmlNode InternalMouseMove( PointF pt, MouseEventArgsF evtArgs );

		/// <summary>
		/// Called by MouseOver event.
		/// </summary>
		/// <param name="pt">Point the mouse moved to.</param>
		/// <param name="evtArgs">Mouse event arguments</param>
		System.Xml.XmlNode InternalMouseOver( PointF pt, MouseEventArgsF evtArgs );

		/// <summary>
		/// Called by MouseUp event
		/// </summary>
		/// <param name="pt">Point the mouse moved to.</param>
		/// <param name="evtArgs">Mouse event arguments</param>
		System.Xml.XmlNode InternalMouseUp( PointF pt, MouseEventArgsF evtArgs );

		#endregion
	}

	/// <summary>
	/// Summary description for SVGDocumentController.
	/// </summary>
	internal interface SVGDocumentController
	{
		/// <summary>
		/// Each handler returns the XmlNode that handled the event.
		/// </summary>
		System.Xml.XmlNode SetMouseClick( MouseEventArgsF e );
		System.Xml.XmlNode SetMouseDoubleClick( MouseEventArgsF e );
		System.Xml.XmlNode SetMouseDown( MouseEventArgsF e );
		System.Xml.XmlNode SetMouseMove( MouseEventArgsF e );
		System.Xml.XmlNode SetMouseOver( MouseEventArgsF e );
		System.Xml.XmlNode SetMouseUp( MouseEventArgsF e );

		/// <summary>
		/// DPI for each axis, taken separately so that non-square pixels are kept.
		/// </summary>
		void SetScreenResolution( float DpiX, float DpiY );
	}
}
