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
		/// <summary>
		/// Get/Set the bottom most coordinate.
		/// Bottom = y + height
		/// </summary>
		float bottom{get;set;}
		/// <summary>
		/// Get/Set the left most coordinate
		/// Left = x
		/// </summary>
		float left{get;set;}
		/// <summary>
		/// Get/Set the right most coordinate.
		/// Right = x + width
		/// </summary>
		float right{get;set;}
		/// <summary>
		/// Get/Set the top most coordinate.
		/// Top = y
		/// </summary>
		float top{get;set;}
	}
}
