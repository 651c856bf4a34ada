namespace ICSharpCode.SharpZipLib.Zip
{
	/// <summary>
	/// Determines the strategy applied when testing archives.
	/// </summary>
	public enum TestStrategy
	{
		/// <summary>
		/// Find the first error only.
		/// </summary>
		FindFirstError,

		/// <summary>
		/// find all possible errors.
		/// </summary>
		FindAllErrors
	}

	/// <summary>
	/// Operation types for test results.
	/// </summary>
	public enum TestOperation
	{
		/// <summary>
		/// Initial recovery only, setting up handlers etc.
		/// </summary>
		Initialising,

		/// <summary>
		/// <seealso cref="Zip.ZipTestResultHandler"/> called prior to testing an entries header.
		/// </summary>
		EntryHeader,

		/// <summary>
		/// Test handler called prior to testing the data of an entry.
		/// </summary>
		EntryData,

		/// <summary>
		/// Test handler called after having tested an entry, after the extended header is processed (if present).
		/// </summary>
		EntryComplete,

		/// <summary>
		/// Test handler called while running tests that are not tied to a single entry.
		/// </summary>
		MiscellaneousTests,

		/// <summary>
		/// Test handler called when testing an archive has finished but completed successfully.
		/// </summary>
		Complete
	};
}
