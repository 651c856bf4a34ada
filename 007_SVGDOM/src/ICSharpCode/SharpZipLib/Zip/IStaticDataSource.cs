using System.IO;

namespace ICSharpCode.SharpZipLib.Zip
{
	/// <summary>
	/// Represents a source of data that can only be evaluated once.
	/// </summary>
	public interface IStaticDataSource
	{
		/// <summary>
		/// Get the <see cref="Stream"/> representing the required data.
		/// </summary>
		/// <returns>Returns the required <see cref="Stream">data source</see>.</returns>
		Stream GetSource();
	}
}
