/*
 * Models an SVG linearGradient element: x1, y1, x2 and y2 are parsed into animated lengths, with
 * the x coordinates on the horizontal axis and the y coordinates on the vertical one. Attribute
 * loading fills base values, attribute changes fill animated values, and Reset copies base back
 * into animated values before resetting child elements. Other attributes go to
 * CSVGGradientElement.
 */
using System.Collections;
using System.Xml;

namespace SVGDOM
{
	///		<remarks>
	///		The linearGradient element is a container element for describing a linear gradient. 
	///     </remarks>
	internal class CSVGLinearGradientElement : CSVGGradientElement, ISvgLinearGradientElement 
	{
		#region ATTRIBUTES
		private ISvgAnimatedLength		_x1;
		private ISvgAnimatedLength		_x2;
		private ISvgAnimatedLength		_y1;
		private ISvgAnimatedLength		_y2;
		
		private ArrayList				_gradientStopList;
		#endregion ATTRIBUTES


		#region IMPLEMENTATION
		public CSVGLinearGradientElement(string prefix, string localName, string namespaceURI, System.Xml.XmlDocument doc) : base(prefix, localName, namespaceURI, doc)
		{			
			_gradientStopList = new ArrayList();	
			_x1 = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
			_x2 = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_X);
			_y1 = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
			_y2 = new CSVGAnimatedLength(this._ownerSVGElement, SVGOrientation.SVG_ORIENTATION_Y);
		}


		#region  PROPERTIES
		bool DOM.IXmlElement.IsEmpty 
		{
			get {return IsEmpty;}
			set {IsEmpty = value;}
		}

		#endregion


		#region SVG LOADING

		/// <summary>
		/// An unparseable coordinate is caught, stored in LastException and reported as
		/// SVGResult.Exception; unknown names go to the base class.
		/// </summary>
		internal override SVGResult LoadSVGElementFromXMLNode(string attrName, string attrValue)
		{
			try
			{
				switch (attrName)
				{
					case "x1":
						_x1.baseVal.valueAsString = attrValue;
						break;
					case "y1":
						_y1.baseVal.valueAsString = attrValue;
						break;
					case "x2":
						_x2.baseVal.valueAsString = attrValue;
						break;
					case "y2":
						_y2.baseVal.valueAsString = attrValue;
						break;
					default:
						return base.LoadSVGElementFromXMLNode(attrName, attrValue);
				}
			}
			catch (System.Exception ex)
			{
				this.LastException = ex;
				return SVGResult.Exception;
			}
			return SVGResult.OK;
		}

		/// <summary>
		/// Updates only the animated value, after the base class has seen the change; with no try
		/// block here, a parse failure propagates to the caller.
		/// </summary>
		internal override bool LoadValueOnNodeChange(string attributeName, string attributeValue)
		{
			base.LoadValueOnNodeChange (attributeName, attributeValue);
			switch (attributeName)
			{
				case "x1":
					_x1.animVal.valueAsString = attributeValue;
					break;
				case "y1":
					_y1.animVal.valueAsString = attributeValue;
					break;
				case "x2":
					_x2.animVal.valueAsString = attributeValue;
					break;
				case "y2":
					_y2.animVal.valueAsString = attributeValue;
					break;
			}

			return true;
		}

		/// <summary>
		/// Restores the four coordinates from their base values, then resets each child that is a
		/// CSVGElement.
		/// </summary>
		internal override void Reset()
		{
			base.Reset();
			_x1.animVal.value = _x1.baseVal.value;
			_y1.animVal.value = _y1.baseVal.value;
			_x2.animVal.value = _x2.baseVal.value;
			_y2.animVal.value = _y2.baseVal.value;

			foreach (XmlNode node in this.ChildNodes)
			{
                CSVGElement el = node as CSVGElement;
				if (el != null)
				{
					el.Reset();
				}
			}
		}
		#endregion

		#region ISvgLinearGradientElement Members

		public ISvgAnimatedLength x1
		{
			get
			{
				return _x1;
			}
		}

		public ISvgAnimatedLength x2
		{
			get
			{
				return _x2;
			}
		}

		public ISvgAnimatedLength y1
		{
			get
			{
				return _y1;
			}
		}

		public ISvgAnimatedLength y2
		{
			get
			{
				return _y2;
			}
		}

		#endregion


		#endregion IMPLEMENTATION
	}


}
