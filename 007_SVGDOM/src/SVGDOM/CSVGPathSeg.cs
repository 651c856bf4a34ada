
/*
 * Base of the path segment classes: each subclass constructor stores its segment kind in a
 * protected field, and pathSegTypeAsLetter turns that kind into its one-letter path command. The
 * absolute and relative kinds of one shape map to the upper-case and lower-case forms of the same
 * letter. Two private static switch tables convert between letters and kinds, one in each
 * direction.
 */
namespace SVGDOM 
{
	/// <exclude/>
	internal class CSVGPathSeg : ISvgPathSeg
	{
		/// <summary>
		/// Only the first character is examined, so "M10" and "M" both give the absolute move-to
		/// kind. A character that is not in the table, such as 'X', falls through to
		/// PATHSEG_UNKNOWN. An empty string throws IndexOutOfRangeException at strType[0], and null
		/// throws NullReferenceException.
		/// </summary>
		private static SVGPathSegType GetPathTypeFromString(string strType)
		{
			SVGPathSegType defPathSegType = SVGPathSegType.PATHSEG_UNKNOWN;

			switch (strType[0]) 
			{
				// Close-path accepts both the upper-case 'Z' and the lower-case 'z' letter.
				case 'Z': return SVGPathSegType.PATHSEG_CLOSEPATH;
				case 'z': return SVGPathSegType.PATHSEG_CLOSEPATH;
				case 'M': return SVGPathSegType.PATHSEG_MOVETO_ABS;
				case 'm': return SVGPathSegType.PATHSEG_MOVETO_REL;
				case 'L': return SVGPathSegType.PATHSEG_LINETO_ABS;
				case 'l': return SVGPathSegType.PATHSEG_LINETO_REL;
				case 'C': return SVGPathSegType.PATHSEG_CURVETO_CUBIC_ABS;
				case 'c': return SVGPathSegType.PATHSEG_CURVETO_CUBIC_REL;
				case 'Q': return SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_ABS;
				case 'q': return SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_REL;
				case 'A': return SVGPathSegType.PATHSEG_ARC_ABS;
				case 'a': return SVGPathSegType.PATHSEG_ARC_REL;
				case 'H': return SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_ABS;
				case 'h': return SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_REL;
				case 'V': return SVGPathSegType.PATHSEG_LINETO_VERTICAL_ABS;
				case 'v': return SVGPathSegType.PATHSEG_LINETO_VERTICAL_REL;
				case 'S': return SVGPathSegType.PATHSEG_CURVETO_CUBIC_SMOOTH_ABS;
				case 's': return SVGPathSegType.PATHSEG_CURVETO_CUBIC_SMOOTH_REL;
				case 'T': return SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_SMOOTH_ABS;
				case 't': return SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_SMOOTH_REL;
			}
			return defPathSegType;
		} // SVGPathSegType GetPathTypeFromString(string strType)

		/// <summary>
		/// This reverses the letter table, but close-path always comes back as upper-case 'Z',
		/// because the kind does not record which case was read. PATHSEG_UNKNOWN and any value that
		/// is not listed give the empty string.
		/// </summary>
		private static string GetSegLetterFromType(SVGPathSegType type)
		{
			string defSegLetter = "";

			switch (type) 
			{
				case SVGPathSegType.PATHSEG_UNKNOWN:						return defSegLetter;
				case SVGPathSegType.PATHSEG_CLOSEPATH:						return "Z";
				case SVGPathSegType.PATHSEG_MOVETO_ABS:					return "M";
				case SVGPathSegType.PATHSEG_MOVETO_REL:					return "m";
				case SVGPathSegType.PATHSEG_LINETO_ABS:					return "L";
				case SVGPathSegType.PATHSEG_LINETO_REL:					return "l";
				case SVGPathSegType.PATHSEG_CURVETO_CUBIC_ABS: 			return "C";
				case SVGPathSegType.PATHSEG_CURVETO_CUBIC_REL:			return "c";
				case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_ABS:		return "Q";
				case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_REL:		return "q";
				case SVGPathSegType.PATHSEG_ARC_ABS: 						return "A";
				case SVGPathSegType.PATHSEG_ARC_REL: 						return "a";
				case SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_ABS:		return "H";
				case SVGPathSegType.PATHSEG_LINETO_HORIZONTAL_REL:		return "h";
				case SVGPathSegType.PATHSEG_LINETO_VERTICAL_ABS: 			return "V";
				case SVGPathSegType.PATHSEG_LINETO_VERTICAL_REL: 			return "v";
				case SVGPathSegType.PATHSEG_CURVETO_CUBIC_SMOOTH_ABS:		return "S";
				case SVGPathSegType.PATHSEG_CURVETO_CUBIC_SMOOTH_REL:		return "s";
				case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_SMOOTH_ABS:	return "T";
				case SVGPathSegType.PATHSEG_CURVETO_QUADRATIC_SMOOTH_REL:	return "t";
			}
			return defSegLetter;
		} // string GetSegLetterFromType(SVGPathSegType type)
		
		/// <summary>
		/// Each subclass constructor sets this after the base constructors run, so a relative class
		/// overwrites the value its absolute parent stored.
		/// </summary>
		protected SVGPathSegType	_pathSegType;


		/// <summary>
		/// pathSegType of CSVGPathSeg
		/// </summary>
		public SVGPathSegType pathSegType
		{
			get { return _pathSegType; }
		}

		/// <summary>
		/// pathSegTypeAsLetter of CSVGPathSeg
		/// </summary>
		public string pathSegTypeAsLetter
		{
			// The letter is computed on every read, so it always matches the current _pathSegType.
			get { return GetSegLetterFromType(_pathSegType); }
		}
	} // CSVGPathSeg
} // SVGDOM
