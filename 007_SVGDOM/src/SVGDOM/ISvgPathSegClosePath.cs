namespace SVGDOM
{
	/// <summary>
	/// Path segment that closes the current subpath (z or Z).
	/// </summary>
	public interface ISvgPathSegClosePath : ISvgPathSeg
	{
	}
}
