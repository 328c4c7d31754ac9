using System.Security.Cryptography;
using NUnit.Framework;
using nsoftware.core;

namespace nsoftware.Tests
{
	[TestFixture]
	public class CryptoTests
	{
		// The managed RSA key (the path without FIPS mode) verifies the digest algorithm that the
		// signature names, not only the hash bytes: a signature over the same 20 bytes as a RIPEMD-160
		// digest is not one over a SHA-1 digest.
		[Test]
		public void RsaSignatureVerifiesOnlyForItsDigestAlgorithm()
		{
			using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider(1024))
			{
				RSAParameters key = rsa.ExportParameters(true);
				byte[] hash = SHA1.Create().ComputeHash(new byte[] { 1, 2, 3 });
				Assert.IsTrue(CryptoHelper.VerifyHash(key, rsa.SignHash(hash, CryptoConfig.MapNameToOID("SHA1")), hash, "SHA1", false));
				byte[] block = new byte[key.Modulus.Length];
				byte[] ripemd160Info = { 0x30, 0x21, 0x30, 0x09, 0x06, 0x05, 0x2b, 0x24, 0x03, 0x02, 0x01, 0x05, 0x00, 0x04, 0x14 };
				block[1] = 1;
				for (int i = 2; i < block.Length - ripemd160Info.Length - hash.Length - 1; i++) block[i] = 0xff;
				ripemd160Info.CopyTo(block, block.Length - ripemd160Info.Length - hash.Length);
				hash.CopyTo(block, block.Length - hash.Length);
				byte[] signature = new ibp41fs(1, block).b(new ibp41fs(1, key.D), new ibp41fs(1, key.Modulus)).l();
				Assert.IsFalse(CryptoHelper.VerifyHash(key, signature, hash, "SHA1", false));
			}
		}

		// In FIPS mode the platform RSA provider encrypts with PKCS#1 padding, as the managed key decrypts.
		[Test]
		public void FipsRsaEncryptionDecryptsBack()
		{
			using (RSACryptoServiceProvider rsa = new RSACryptoServiceProvider(1024))
			{
				RSAParameters key = rsa.ExportParameters(true);
				byte[] secret = { 3, 1, 4, 1, 5, 9, 2, 6 };
				Assert.AreEqual(secret, CryptoHelper.Decrypt(key, CryptoHelper.Encrypt(key, secret, true), false, false));
			}
		}

		// The short-prime (export) choice of the TLS server gets a group that can't be broken, and
		// both sides still reach the same secret.
		[Test]
		public void DiffieHellmanShortPrimeChoiceUsesTheLargeGroup()
		{
			DiffieHellman server = DiffieHellman.a();
			server.a(true);
			Assert.AreEqual(2048, server.f());

			DiffieHellman client = DiffieHellman.b();
			client.a(server.g());
			client.b(server.d());
			client.e();
			client.c(server.c3());
			server.c(client.c3());
			Assert.AreEqual(server.c(), client.c());
		}
	}
}
