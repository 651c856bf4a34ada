namespace SVGDOM.Internal
{
	/// <summary>
	/// Summary description for DataService.
	/// </summary>
	internal interface DataService
	{
		/// <summary>
		/// Produces a string on each call, and lastUpdate and rate go with it.
		/// </summary>
		string Resolve();
		int lastUpdate{get;}
		float rate{get;}
	}
}
