namespace SVGDOM
{
	/// <summary>
	/// To compile and run the scripts.
	/// </summary>
	public interface IApplication
	{
		/// <summary>
		/// Initializes this instance. Will be called after the 
		/// <see cref="T:ISvgDocument"/> is initialized by the loader.
		/// </summary>
		/// <param name="svgDoc">The svg doc.</param>
		void Initialize(ISvgDocument svgDoc);
	}
}
