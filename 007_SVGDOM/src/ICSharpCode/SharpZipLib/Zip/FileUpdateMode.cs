namespace ICSharpCode.SharpZipLib.Zip
{
	/// <summary>
	/// Determines how entries are tested once they have been updated.
	/// </summary>
	public enum FileUpdateMode
	{
		/// <summary>
		/// Each file is tested after it is updated before progressding to the next entry.
		/// This is the safest option to use but is slowest.
		/// </summary>
		Safe,
		/// <summary>
		/// Each file is tested after it has been written to the central directory.
		/// </summary>
		Direct
	}
}
