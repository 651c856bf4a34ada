namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgWindow.
	/// </summary>
	public interface ISvgWindow
	{
		#region Properties
		/// <summary>
		/// Get the document for this window
		/// </summary>
		ISvgDocument Document{get;}
		/// <summary>
		/// Get the inner height of the window.
		/// </summary>
		long InnerHeight{get;}
		/// <summary>
		/// Get the inner width of the window.
		/// </summary>
		long InnerWidth{get;}
		/// <summary>
		/// Get/Set the source as URI that needs to be loaded for this element.
		/// </summary>
		string src{get;set;}
		#endregion

		#region Methods
		/// <summary>
		/// Show an alert message.
		/// </summary>
		/// <param name="message">Message to display.</param>
		void alert(string message);
		#endregion
	}
}
