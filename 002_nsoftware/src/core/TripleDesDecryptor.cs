/*
 * Decrypts a whole buffer in one call using ibp41da with PKCS7 padding. The IV is copied first.
 * When the padding does not check out, as with a wrong key, TransformFinalBlock throws.
 */
using System;
using System.Security.Cryptography;

namespace nsoftware.core 
{
internal class TripleDesDecryptor 
{
	public static byte[] Decrypt(byte [] data, byte [] key, byte [] iv)
	{
		ICryptoTransform decryptor = null;
		SymmetricAlgorithm algorithm = new ibp41da();
		algorithm.Padding = PaddingMode.PKCS7;
		byte[] ivCopy = new byte[iv.Length];

		Array.Copy(iv, 0, ivCopy, 0, iv.Length);

		decryptor = algorithm.CreateDecryptor(key, ivCopy);
		return decryptor.TransformFinalBlock(data, 0, data.Length);
	}
}
}
