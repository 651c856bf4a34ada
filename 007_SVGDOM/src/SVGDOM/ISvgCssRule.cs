namespace SVGDOM
{
	/// <summary>
	/// The rule code is a get-only property rather than a constant.
	/// </summary>
	public interface ISvgCssRule
	{
		/// <summary>
		/// SVG-specific CSS rules.
		/// </summary>
		ushort COLOR_PROFILE_RULE
		{
			get;
		}
	}
}
