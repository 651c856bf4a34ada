namespace ICSharpCode.SharpZipLib.Core
{
	/// <summary>
	/// Defines transform of file names to archive entry names.
	/// </summary>
	public interface INameTransform
	{
		/// <summary>
		/// Given a File name determine the Archive entry name
		/// </summary>
		/// <param name="name">The file name to transform.</param>
		string TransformFile(string name);
		
		/// <summary>
		/// Given a directory name determine the Archive entry name.
		/// </summary>
		/// <param name="name">The directory name to transform.</param>
		string TransformDirectory(string name);
	}
}
