namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgRect.
	/// </summary>
	public interface ISvgRect
	{
		#region Properties
		/// <summary>
		/// Get/Set the bottom most coordinate.
		/// Bottom = y + height
		/// </summary>
		float bottom{get;set;}
		/// <summary>
		/// Get/Set the height of the box.
		/// </summary>
		float height{get;set;}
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
		/// <summary>
		/// Get/Set the width of the box.
		/// </summary>
		float width{get;set;}
		/// <summary>
		/// Get/Set the X position of the upper left point.
		/// </summary>
		float x{get;set;}
		/// <summary>
		/// Get/Set the Y position of the upper left point.
		/// </summary>
		float y{get;set;}
		#endregion
	}
}
