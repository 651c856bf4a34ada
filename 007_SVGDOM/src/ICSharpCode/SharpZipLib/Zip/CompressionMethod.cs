namespace ICSharpCode.SharpZipLib.Zip
{
	/// <summary>
	/// Defines known values for the <see cref="ZipEntry">Compression method</see> used for <see cref="ZipEntry">ZipEntries</see> within a zip file.
	/// </summary>
	public enum CompressionMethod 
	{
		/// <summary>
		/// Stored - The entry is stored (no compression)
		/// </summary>
		Stored = 0,

		/// <summary>
		/// Deflated - The entry is Deflated
		/// </summary>
		Deflated = 8,

		/// <summary>
		/// Deflate64 - The entry is Deflate 64
		/// </summary>
		Deflate64 = 9,

		/// <summary>
		/// bzip compression
		/// </summary>
		BZip2 = 11,

		/// <summary>
		/// WinZip special for AES encryption
		/// </summary>
		WinZipAES = 99,
	}
}
