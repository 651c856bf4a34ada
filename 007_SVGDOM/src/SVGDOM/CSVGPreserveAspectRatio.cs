/*
 * Holds an alignment and a meet-or-slice setting as plain get/set values with no validation or
 * side effects; both keep their enum's default value until set.
 */
using SVGDOM;

namespace SVGDOM
{
	/// <summary>
	/// Summary description for CSVGPreserveAspectRatio.
	/// </summary>
	internal class CSVGPreserveAspectRatio : ISvgPreserveAspectRatio
	{
		private SVGPreserveAspectRatioType _align;
		private SVGMeetOrSliceType _meetOrSlice;
		
		public CSVGPreserveAspectRatio()
		{
		}

		#region ISvgPreserveAspectRatio
		public SVGPreserveAspectRatioType align
		{
			get
			{
				return _align;
			}
			set
			{
				_align = value;
			}
		}

		public SVGMeetOrSliceType meetOrSlice
		{
			get
			{
				return _meetOrSlice;
			}
			set
			{
				_meetOrSlice = value;
			}
		}
		#endregion
	}
}
