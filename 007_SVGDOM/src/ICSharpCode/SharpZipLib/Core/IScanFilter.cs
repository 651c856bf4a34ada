namespace ICSharpCode.SharpZipLib.Core
{
	/// <summary>
	/// Scanning filters support
	/// </summary>
	public interface IScanFilter
	{
		/// <summary>
		/// Return <c>true</c> if <paramref name="name"/> matches the filters
		/// </summary>
		/// <param name="name">The name to test for a match</param>
		bool IsMatch(string name);
	}
}
