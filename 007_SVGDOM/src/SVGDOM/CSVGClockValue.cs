using System;

namespace SVGDOM
{
	/// <summary>
	/// Clock-value	:=  	( Full-clock-value | Partial-clock-value | Timecount-value )
	/// Timecount-value	:=	Timecount ("." Fraction)? (Metric)?
	/// Metric	:=	"h" | "min" | "s" | "ms"
	/// Timecount	:=	DIGIT+
	/// Fraction	:=	DIGIT+
	/// DIGIT	:=	( "0" | "1" | "2" | "3" | "4" | "5" | "6" | "7" | "8" | "9" )
	/// </summary>
	internal class CSVGClockValue
	{
		private float								_value					= 0.0f;
		private string								_valueAsString			= null;

		/// <summary>
		/// Seconds take precedence unless the text ends in "ms"; "1500ms" gives 1.5 and "2s" gives
		/// 2.
		/// </summary>
		private void ExtractValues()
		{
			// String.Trim returns a new string, so this call leaves _valueAsString unchanged.
			_valueAsString.Trim();
			if (_valueAsString.EndsWith("s")==true && _valueAsString.EndsWith("ms")==false)
			{
				// value should be in seconds
				string							tws					= _valueAsString.Replace("s", "");
				tws.Trim();
				_value											= System.Convert.ToSingle(tws, System.Globalization.CultureInfo.InvariantCulture);
				return;
			}
			if(_valueAsString.EndsWith("ms")==true)
			{
				// value should be in milliseconds
				string							tws					= _valueAsString.Replace("ms", "");
				tws.Trim();
				_value											= System.Convert.ToSingle(tws, System.Globalization.CultureInfo.InvariantCulture);
				// adjust for milliseconds
				_value											/= 1000.0f;
				return;
			}
			// Values ending in "media" are stored as -1 to stand for the media duration.
			if (_valueAsString.EndsWith("media") == true) // -1 indicates media duration
			{
				_value											= -1;
				return;
			}
			if (_valueAsString.EndsWith("min") == true)
			{
				// value should be in minutes
				_value											= System.Convert.ToSingle(_valueAsString.Replace("min", ""), System.Globalization.CultureInfo.InvariantCulture) * 60.0f;
				return;
			}
			if (_valueAsString.EndsWith("h") == true)
			{
				// value should be in hours
				_value											= System.Convert.ToSingle(_valueAsString.Replace("h", ""), System.Globalization.CultureInfo.InvariantCulture) * 3600.0f;
				return;
			}
			if (_valueAsString.Contains(":") == true)
			{
				// full or partial clock value, hours:minutes:seconds or minutes:seconds
				string[]						parts				= _valueAsString.Split(':');
				_value											= 0.0f;
				foreach (string part in parts)
					_value										= _value * 60.0f + System.Convert.ToSingle(part, System.Globalization.CultureInfo.InvariantCulture);
				return;
			}
			// no symbols found, let's just take the value as seconds
			_value												= System.Convert.ToSingle(_valueAsString, System.Globalization.CultureInfo.InvariantCulture);
		}

		public float value
		{
			get{return _value;}
			set
			{
				_value										= value;
			}
		}

		// setting this value will extract specific value information from the string
		public string valueAsString
		{
			get{return _valueAsString;}
			set
			{
				_valueAsString							= value;
				// Parses immediately, so setting an unparseable string throws from the setter.
				ExtractValues();
			}
		}
	};
}
