/*
 * Gzip-compresses and decompresses whole byte arrays in memory; Decompress reverses Compress.
 */
using System.IO;
using System.IO.Compression;

namespace DaltaRex
{
	/// <summary>
	/// Compresses the data sent to and from the server.
	/// </summary>
	internal class clsCompress
	{
		public byte[] Compress(byte[] bytData)
		{
			MemoryStream mStream = new MemoryStream();
			using(GZipStream zStream = new GZipStream(mStream, CompressionMode.Compress))
			{
				zStream.Write(bytData, 0, bytData.Length);
			}
			// Read only after the using block has disposed the GZipStream, which writes the final
			// block and trailer; ToArray still works on the closed MemoryStream.
			return mStream.ToArray();
		}

		public byte[] Decompress(byte[] bytData)
		{
			MemoryStream mStream = new MemoryStream();
			using(GZipStream zStream = new GZipStream(new MemoryStream(bytData), CompressionMode.Decompress))
			{
				zStream.CopyTo(mStream);
			}
			return mStream.ToArray();
		}
	}
}
