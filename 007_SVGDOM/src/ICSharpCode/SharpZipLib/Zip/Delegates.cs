using System;

namespace ICSharpCode.SharpZipLib.Zip
{
	/// <summary>
	/// Delegate invoked during <see cref="ZipFile.TestArchive">test archive</see> operations.
	/// </summary>
	public delegate void ZipTestResultHandler(TestStatus status, string message);
}
