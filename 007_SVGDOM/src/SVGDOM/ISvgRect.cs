namespace SVGDOM
{	
	/// <summary>
	/// Rectangle given by x, y, width and height values.
	/// </summary>
	public interface ISvgRect
	{
		float height
		{
			set;
			get;
		}
		float width
		{
			set;
			get;
		}
		float x
		{
			set;
			get;
		}
		float y
		{
			set;
			get;
		}
	}
}
