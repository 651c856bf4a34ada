using System;
using System.IO;

namespace ICSharpCode.SharpZipLib.Zip
{
	/// <summary>
	/// Defines facility for extra storage facilities when updating zip archives.
	/// </summary>
	public interface IArchiveStorage
	{
		/// <summary>
		/// Get the <see cref="FileUpdateMode"/> to apply during updates.
		/// </summary>
		FileUpdateMode UpdateMode { get; }
		
		/// <summary>
		/// Get an empty (with zero length) <see cref="Stream"/> that can be used for temporary
		/// storage.
		/// </summary>
		/// <returns>Returns a temporary output <see cref="Stream"/></returns>
		Stream GetTemporaryOutput();
		
		/// <summary>
		/// Convert a <see cref="Stream">temporary</see> <see cref="Stream"/> to its final form.
		/// </summary>
		/// <returns>Returns a read-only <see cref="Stream"/> that can be used to read
		/// the final storage for the archive.</returns>
		Stream ConvertTemporaryToFinal();
		
		/// <summary>
		/// Make a temporary <see cref="Stream"/> that is a copy of an existing one.
		/// </summary>
		/// <param name="stream">The <see cref="Stream"/> to copy.</param>
		/// <returns>Returns a <see cref="Stream"/> that is a temporary copy of the one supplied.</returns>
		Stream MakeTemporaryCopy(Stream stream);
		
		/// <summary>
		/// Return a <see cref="Stream">stream</see> suitable for performing direct updates on the
		/// underlying storage.
		/// </summary>
		/// <param name="stream">The <see cref="Stream"/> to open for direct update.</param>
		/// <returns>Returns a <see cref="Stream"/> suitable for direct updating.</returns>
		Stream OpenForDirectUpdate(Stream stream);
		
		/// <summary>
		/// Disposes of this instance.
		/// </summary>
		void Dispose();
	}
}
