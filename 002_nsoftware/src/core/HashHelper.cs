using System.Security.Cryptography;

namespace nsoftware.core
{
	internal class HashHelper
	{
		// Names as the callers use them.
		public static byte[] a(byte[] data) { return ComputeSha1(data); }
		public static byte[] b(byte[] data) { return ComputeCustomHash(data); }
		public static byte[] c(byte[] data) { return ComputeMd5(data); }

		public static byte[] ComputeMd5(byte[] data)
		{
			System.Security.Cryptography.MD5CryptoServiceProvider md5 = new System.Security.Cryptography.MD5CryptoServiceProvider();
			byte[] hash = md5.ComputeHash(data);
			return hash;
		}

		public static byte[] ComputeCustomHash(byte[] data)
		{
			byte[] hash = new ibp41ij().ComputeHash(data);
			return hash;
		}

		public static byte[] ComputeSha1(byte[] data)
		{
			System.Security.Cryptography.SHA1CryptoServiceProvider sha1 = new System.Security.Cryptography.SHA1CryptoServiceProvider();
			byte[] hash = sha1.ComputeHash(data);
			return hash;
		}
	}
}
