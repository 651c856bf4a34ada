namespace ICSharpCode.SharpZipLib.Core
{
	/// <summary>
	/// Directly process a directory.
	/// </summary>
	public delegate void ProcessDirectoryDelegate(object sender, DirectoryEventArgs e);

	/// <summary>
	/// Scan a directory failure delegate
	/// </summary>
	public delegate void DirectoryFailureDelegate(object sender, ScanFailureEventArgs e);

	/// <summary>
	/// Scan a file failure delegate
	/// </summary>
	public delegate void FileFailureDelegate(object sender, ScanFailureEventArgs e);

	/// <summary>
	/// Process a file directly
	/// </summary>
	public delegate void ProcessFileDelegate(object sender, ScanEventArgs e);
}
