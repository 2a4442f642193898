/*
 * Encrypts and decrypts strings with TripleDES under one fixed key and IV shared by every
 * instance: EncryptData turns text into UTF-8 bytes, runs them through Transform and returns
 * Base64, and DecryptData runs the same chain backwards.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace DaltaRex
{
	/// <summary>
	/// Encrypts the client's own files (the configuration file, pk.smd) with TripleDES: Base64 text out.
	/// </summary>
	public class clsEncryption
	{
		private static readonly byte[] mbytKey = Encoding.ASCII.GetBytes("DaltaRexClientFileKey024");
		private static readonly byte[] mbytIV = Encoding.ASCII.GetBytes("DaltaRex");

		public string EncryptData(string strData)
		{
			return Convert.ToBase64String(Transform(Encoding.UTF8.GetBytes(strData), true));
		}

		public string DecryptData(string strData)
		{
			// Trim drops surrounding whitespace, such as a line break left at the end of a file,
			// before the Base64 text is decoded.
			return Encoding.UTF8.GetString(Transform(Convert.FromBase64String(strData.Trim()), false));
		}

		private byte[] Transform(byte[] bytData, bool blnEncrypt)
		{
			TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
			ICryptoTransform transform = blnEncrypt ? des.CreateEncryptor(mbytKey, mbytIV) : des.CreateDecryptor(mbytKey, mbytIV);
			MemoryStream mStream = new MemoryStream();
			using(CryptoStream cStream = new CryptoStream(mStream, transform, CryptoStreamMode.Write))
			{
				cStream.Write(bytData, 0, bytData.Length);
			}
			// Comes after the using block because disposing the CryptoStream writes the final
			// padded block.
			return mStream.ToArray();
		}
	}
}
