/*
 * Holds one SVG length: setting valueAsString parses text such as 12.5mm into a number and a unit,
 * and convertToSpecifiedUnits turns that number into the stored _value. The value getter resolves
 * relative units on demand. Percentages resolve against the root element's viewBox size on the
 * length's orientation axis, and em or ex against the shared static currentFontSize. Parsing uses
 * the invariant culture, so a period is the decimal separator.
 */
using System;
using System.Globalization;

namespace SVGDOM
{
	internal class CSVGLength : ISvgLength
	{
		/// <summary>
		/// Shared by every instance: changing currentFontSize changes the value of all em and ex
		/// lengths at once.
		/// </summary>
		internal static float DEFAULTFONTSIZE = 2.9f;		 
		internal static float currentFontSize = DEFAULTFONTSIZE;

		#region ATTRIBUTES
			private SVGOrientation _orientation;
			private ISvgSvgElement							_rootElement;
			private SVGLengthType							_unitType;
			private float									_value;
			private string									_valueAsString;
			protected float									_valueInSpecifiedUnits;
		#endregion ATTRIBUTES

			#region IMPLEMENTATION					 

		/// <summary>
		/// Starts with unit type unknown, so the getter returns the raw _value until a string is
		/// parsed or a unit is set.
		/// </summary>
		public CSVGLength(ISvgSvgElement rootElement, SVGOrientation orientation)
		{	  
		_rootElement = rootElement;
		_unitType = SVGLengthType.SVG_LENGTHTYPE_UNKNOWN;
		_orientation = orientation;
		}	

		#region ISvgLength Members

		public event System.EventHandler ValueChangedEvent;

		/// <summary>
		/// Fixes the unit type and computes _value from _valueInSpecifiedUnits, so that field must
		/// be set first. Percentages are stored as a fraction, so 50 becomes 0.5. cm and mm are
		/// divided by 2.54 and 25.4 and then scaled by the root's pixelUnitToMillimeterX. em and ex
		/// leave _value untouched because the getter computes them.
		/// </summary>
		public void convertToSpecifiedUnits(SVGLengthType unitType)
		{
		_unitType = unitType;
		float pixelMM = _rootElement.pixelUnitToMillimeterX;
		switch (_unitType)
			{
				case SVGLengthType.SVG_LENGTHTYPE_PERCENTAGE:
					if (_orientation == SVGOrientation.SVG_ORIENTATION_X)
					{
						_value = (_valueInSpecifiedUnits/100);
					}
					else if(_orientation == SVGOrientation.SVG_ORIENTATION_Y)
					{
						_value = (_valueInSpecifiedUnits/100);
					}
					else
					{
						_value = (_valueInSpecifiedUnits/100);
					}
					break;
				case SVGLengthType.SVG_LENGTHTYPE_PX:
					_value = (_valueInSpecifiedUnits);
					break;
				case SVGLengthType.SVG_LENGTHTYPE_CM:
					_value = (_valueInSpecifiedUnits/2.54f)*pixelMM;
					break;
				case SVGLengthType.SVG_LENGTHTYPE_MM:
					_value = (_valueInSpecifiedUnits/25.4f)*pixelMM;
					break;
				case SVGLengthType.SVG_LENGTHTYPE_IN:
					_value = (_valueInSpecifiedUnits*pixelMM);					
					break;
				case SVGLengthType.SVG_LENGTHTYPE_PT:
					_value = (_valueInSpecifiedUnits);					
					break;
				case SVGLengthType.SVG_LENGTHTYPE_PC:
					_value = (_valueInSpecifiedUnits*pixelMM)/6;					
					break;
				case SVGLengthType.SVG_LENGTHTYPE_EMS:
					break;
				case SVGLengthType.SVG_LENGTHTYPE_EXS:
					break;
			}
		}
	
		#endregion

		/// <summary>
		/// Finds the unit by suffix and strips it with Replace, which removes every occurrence of
		/// the unit text, not only the trailing one. Text without a known suffix is read as a plain
		/// number of unit type NUMBER. An empty string sets _value to 0 and keeps the previous unit
		/// type. Unparseable text makes Convert.ToSingle throw FormatException to the caller.
		/// </summary>
		private void ExtractValues()
		{
			string tempValue;

			_valueAsString = _valueAsString.Trim();

			if (_valueAsString.EndsWith("cm"))
			{
				tempValue = _valueAsString.Replace("cm", "");
				tempValue.Trim();
				_valueInSpecifiedUnits = Convert.ToSingle(tempValue, CultureInfo.InvariantCulture);
				this.convertToSpecifiedUnits(SVGLengthType.SVG_LENGTHTYPE_CM);
			}
			else if (_valueAsString.EndsWith("mm"))
			{
				tempValue = _valueAsString.Replace("mm", "");
				tempValue.Trim();
				_valueInSpecifiedUnits = Convert.ToSingle(tempValue, CultureInfo.InvariantCulture);
				this.convertToSpecifiedUnits(SVGLengthType.SVG_LENGTHTYPE_MM);
			}
			else if (_valueAsString.EndsWith("in"))
			{
				tempValue = _valueAsString.Replace("in", "");
				tempValue.Trim();
				_valueInSpecifiedUnits = Convert.ToSingle(tempValue, CultureInfo.InvariantCulture);
				this.convertToSpecifiedUnits(SVGLengthType.SVG_LENGTHTYPE_IN);
			}
			else if (_valueAsString.EndsWith("%"))
			{
				tempValue = _valueAsString.Replace("%", "");
				tempValue.Trim();
				_valueInSpecifiedUnits = Convert.ToSingle(tempValue, CultureInfo.InvariantCulture);
				this.convertToSpecifiedUnits(SVGLengthType.SVG_LENGTHTYPE_PERCENTAGE);
			}
			else if (_valueAsString.EndsWith("em"))
			{
				tempValue = _valueAsString.Replace("em", "");
				tempValue.Trim();
				_valueInSpecifiedUnits = Convert.ToSingle(tempValue, CultureInfo.InvariantCulture);
				this.convertToSpecifiedUnits(SVGLengthType.SVG_LENGTHTYPE_EMS);
			}
			else if (_valueAsString.EndsWith("ex"))
			{
				tempValue = _valueAsString.Replace("ex", "");
				tempValue.Trim();
				_valueInSpecifiedUnits = Convert.ToSingle(tempValue, CultureInfo.InvariantCulture);
				this.convertToSpecifiedUnits(SVGLengthType.SVG_LENGTHTYPE_EXS);
			}
			else if (_valueAsString.EndsWith("px"))
			{
				tempValue = _valueAsString.Replace("px", "");
				tempValue.Trim();
				_valueInSpecifiedUnits = Convert.ToSingle(tempValue, CultureInfo.InvariantCulture);
				this.convertToSpecifiedUnits(SVGLengthType.SVG_LENGTHTYPE_PX);
			}
			else if (_valueAsString.EndsWith("pt"))
			{
				tempValue = _valueAsString.Replace("pt", "");
				tempValue.Trim();
				_valueInSpecifiedUnits = Convert.ToSingle(tempValue, CultureInfo.InvariantCulture);
				this.convertToSpecifiedUnits(SVGLengthType.SVG_LENGTHTYPE_PT);
			}
			else if (_valueAsString.EndsWith("pc"))
			{
				tempValue = _valueAsString.Replace("pc", "");
				tempValue.Trim();
				_valueInSpecifiedUnits = Convert.ToSingle(tempValue, CultureInfo.InvariantCulture);
				this.convertToSpecifiedUnits(SVGLengthType.SVG_LENGTHTYPE_PC);
			}
			else if (this._valueAsString=="")
			{
				this._value = 0;
			}
			else
			{
				_valueInSpecifiedUnits = Convert.ToSingle(_valueAsString, CultureInfo.InvariantCulture);
				_value = _valueInSpecifiedUnits;
				_unitType = SVGLengthType.SVG_LENGTHTYPE_NUMBER;
			}
		}
		#endregion IMPLEMENTATION
		#region ISvgLength Members

		public void newValueSpecifiedUnits(SVGLengthType unitType, float valueInSpecifiedUnits)
		{
		}

		#endregion

		#region ISvgLength Members

		internal SVGOrientation orientation
		{
			get
			{
				return _orientation;
			}
			set
			{
				_orientation = value;
			}
		}

		public SVGLengthType unitType
		{
			get
			{
				return _unitType;
			}
		}

		/// <summary>
		/// With a viewBox width of 400, 50% on the X axis returns 200; 2em at the default font size
		/// returns 2 * 2.9 / 0.7, about 8.29, and 2ex half of that.
		/// </summary>
		public float value
		{
			get
			{ 
				switch (_unitType)
				{
					case SVGLengthType.SVG_LENGTHTYPE_UNKNOWN:
						return _value;
					case SVGLengthType.SVG_LENGTHTYPE_PERCENTAGE:
						if (this._orientation == SVGOrientation.SVG_ORIENTATION_Y)
						{
							return (_rootElement.viewBox.animVal.height*_value);
						}
						else
							return (_rootElement.viewBox.animVal.width*_value);
					case SVGLengthType.SVG_LENGTHTYPE_EMS:
						return (_valueInSpecifiedUnits*currentFontSize)/0.7f;
					case SVGLengthType.SVG_LENGTHTYPE_EXS:
						return (_valueInSpecifiedUnits*currentFontSize)/1.4f;
					default:
						return _value;
				}
				
			}
			// ValueChangedEvent is raised before _value is stored, so handlers reading value still
			// see the old number. The unit type is kept, so for a percentage the getter still
			// multiplies the stored number by the viewBox size, and for em or ex it ignores it.
			set
			{
				if (ValueChangedEvent != null)
				{
					ValueChangedEvent (this, new System.EventArgs());
				}
				_value = value;
			}

		}

		public string valueAsString
		{
			get
			{
				return _valueAsString;
			}
			set
			{
				// Setting the text reparses it at once, updating the unit type and value.
				_valueAsString = value;
				ExtractValues();
			}
		}

		public float valueInSpecifiedUnits
		{
			get
			{
				return _valueInSpecifiedUnits;
			}
			// Stores the number only; value is not recomputed until convertToSpecifiedUnits runs.
			set
			{
				_valueInSpecifiedUnits = value;
			}
		}

		#endregion


	}


}
