namespace ICSharpCode.SharpZipLib.Zip
{
	/// <summary>
	/// Determines how whether Zip64 extensions are using to perform updates.
	/// </summary>
	public enum UseZip64
	{
		/// <summary>
		/// Zip64 extensions are never used.
		/// </summary>
		/// <remarks>
		/// Archive size is limited to 0xffffffff bytes or approx 4 Gigabytes
		/// In addition the number of entries is limited to 0xffff or 65535.
		/// </remarks>
		Off,
		/// <summary>
		/// Zip64 extensions are used as required.
		/// </summary>
		On,
		/// <summary>
		/// Zip64 extensions are always used.
		/// </summary>
		/// <remarks>
		/// Very small update operations become large however this improves compatibility with
		/// external archiver programs that would rely on the presence of Zip64 extended data.
		/// </remarks>
		Dynamic
	}
}
