using System;
using System.IO;

namespace ICSharpCode.SharpZipLib.BZip2
{
	/// <summary>
	/// Allows to create bzip2 streams for compressing and decompressing
	/// data.  The file format is same as the one used by bzip2 program.
	/// Patented techniques are not supported but all patches of the
	/// original implementation are included (blocksize below 100k).
	/// </summary>
	public sealed class BZip2 {

		/// <summary>
		/// Decompress the <paramref name="inStream">input</paramref> writing 
		/// uncompressed data to the <paramref name="outStream">output stream</paramref>
		/// </summary>
		/// <param name="inStream">The readable stream containing data to decompress.</param>
		/// <param name="outStream">The output stream to receive the decompressed data.</param>
		public static void Decompress(Stream inStream, Stream outStream)
		{
			// Both arguments are checked before either using block starts, so a null argument
			// throws without closing the other stream.
			if ( inStream == null ) {
				throw new System.ArgumentNullException("inStream");
			} else if( outStream == null ) {
				throw new System.ArgumentNullException("outStream");
			} else {
				// The caller's outStream is disposed when this returns, after bzipOut. It cannot
				// be written to again.
				using ( outStream ) {
					using ( BZip2InputStream bzipIn = new BZip2InputStream(inStream) ) {
						int bite;								
						// ReadByte returns -1 only at the end of the decompressed data, and every
						// other value fits a byte exactly.
						while ( (bite = bzipIn.ReadByte()) != -1 ) {
							outStream.WriteByte((byte)bite);
						}
					}
				}
			}	
		}

		/// <summary>
		/// Compress the <paramref name="inStream">input stream</paramref> sending 
		/// result data to <paramref name="outStream">output stream</paramref>
		/// </summary>
		/// <param name="inStream">The readable stream to compress.</param>
		/// <param name="outStream">The output stream to receive the compressed data.</param>
		/// <param name="blockSize">The block size to use.  Valid ranges are 1-9.
		/// A block size of 9 will provide the most compression but be the slowest.
		/// </param>
		public static void Compress(Stream inStream, Stream outStream, int blockSize)
		{
			if ( inStream == null ) {
				throw new ArgumentNullException("inStream");
			} else if( outStream == null ) {
				throw new ArgumentNullException("outStream");
			} else {
				// Here the caller's inStream is the one closed on return. bzipOut is disposed
				// first, so all compressed data passes through it before inStream closes.
				using ( inStream ) {
					using ( BZip2OutputStream bzipOut = new BZip2OutputStream(outStream, blockSize) ) {
						int bite;
						while ( (bite = inStream.ReadByte()) != -1 ) {
							bzipOut.WriteByte((byte)bite);
						}
					}
				}
			}
		}

		/// <summary>
		/// Private constructor
		/// </summary>
		private BZip2() {
		}
	}
}
