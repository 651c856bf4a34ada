namespace ICSharpCode.SharpZipLib.Zip.Compression
{
	/// <summary>
	/// This enum contains some recommended stategy for the deflater.
	/// </summary>
	public enum DeflateStrategy
	{
		/// <summary>
		/// The default stategy for normal entropy data
		/// </summary>
		Default     = 0,
		/// <summary>
		/// The stategy to use for filtered data, that
		/// is more random and got more small values.
		/// </summary>
		Filtered    = 1,
		/// <summary>
		/// The stategy to use for data no further data
		/// compression exept huffman encoding is intended.
		/// </summary>
		HuffmanOnly = 2
	}
}
