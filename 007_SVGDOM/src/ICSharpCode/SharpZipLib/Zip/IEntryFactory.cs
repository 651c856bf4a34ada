using ICSharpCode.SharpZipLib.Core;

namespace ICSharpCode.SharpZipLib.Zip
{
	/// <summary>
	/// Defines factory methods for creating new <see cref="ZipEntry">zip entries</see>
	/// </summary>
	public interface IEntryFactory
	{
		/// <summary>
		/// Create a <see cref="ZipEntry"/> for a file given its name
		/// </summary>
		/// <param name="fileName">The name of the file to create an entry for.</param>
		/// <returns>Returns a <see cref="ZipEntry"/> for the file <paramref name="fileName">passed</paramref></returns>
		ZipEntry MakeFileEntry(string fileName);
		
		/// <summary>
		/// Create a <see cref="ZipEntry"/> for a directory given its name
		/// </summary>
		/// <param name="directoryName">The name of the directory to create an entry for.</param>
		/// <returns>Returns a <see cref="ZipEntry"/> for the directory <paramref name="directoryName">passed</paramref></returns>
		ZipEntry MakeDirectoryEntry(string directoryName);

		/// <summary>
		/// The <see cref="INameTransform">name transform</see> being used to create entries.
		/// </summary>
		/// <remarks>
		/// This can be used when wrapping streams or extracting archives.
		/// </remarks>
		INameTransform NameTransform {
			// The interface requires both accessors, so an implementation cannot offer a read-only
			// transform.
			get;
			// Setting replaces the transform consulted for the names of entries made by
			// MakeFileEntry and MakeDirectoryEntry.
			set;
		}
	}
}
