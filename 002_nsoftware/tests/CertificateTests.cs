using System;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using NUnit.Framework;
using nsoftware.IBizPay;

namespace nsoftware.Tests
{
	// data/leaf.pem, leaf.der and leaf.pfx (password "test", with the CA) were made with openssl 3.0:
	//   openssl req -x509 -newkey rsa:1024 -nodes -keyout ca.key -out ca.pem -days 3650 -subj "/O=IBizPay Tests/CN=Test CA"
	//   openssl req -newkey rsa:1024 -nodes -keyout leaf.key -out leaf.csr -subj "/C=US/O=IBizPay Tests/CN=Test Leaf"
	//   openssl x509 -req -in leaf.csr -CA ca.pem -CAkey ca.key -set_serial 0x0A1B2C3D4E5F -days 3650 -sha256 -out leaf.pem
	//   openssl x509 -in leaf.pem -outform DER -out leaf.der
	//   openssl pkcs12 -export -in leaf.pem -inkey leaf.key -certfile ca.pem -passout pass:test
	//           -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1 -out leaf.pfx
	// The expected values are what "openssl x509 -noout -subject -issuer -serial -dates -fingerprint -pubkey" printed.
	[TestFixture]
	public class CertificateTests
	{
		static string Data(string name)
		{
			return Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "data", name);
		}

		bool platformApi;

		[SetUp]
		public void UseManagedStores()
		{
			platformApi = nsoftware.core.ibp41d4.q;
			nsoftware.core.ibp41d4.q = false;
		}

		[TearDown]
		public void RestoreStores()
		{
			nsoftware.core.ibp41d4.q = platformApi;
		}

		static void AssertLeaf(Certificate certificate, bool privateKey)
		{
			Assert.AreEqual("C=US, O=IBizPay Tests, CN=Test Leaf", certificate.Subject);   // C = US, O = IBizPay Tests, CN = Test Leaf
			Assert.AreEqual("O=IBizPay Tests, CN=Test CA", certificate.Issuer);            // O = IBizPay Tests, CN = Test CA
			Assert.AreEqual("0A1B2C3D4E5F", certificate.SerialNumber);
			Assert.AreEqual("15-Dec-2026 20:59:18", certificate.EffectiveDate);             // notBefore=Dec 15 20:59:18 2026 GMT
			Assert.AreEqual("12-Dec-2036 20:59:18", certificate.ExpirationDate);            // notAfter=Dec 12 20:59:18 2036 GMT
			Assert.AreEqual("F2542466E6B0C9B8A586E9E3E0608ADBF61B1632", certificate.ThumbprintSHA1.Replace(":", "").ToUpper());
			Assert.AreEqual("75A63B2A817A411110964F1EAF20E8C6", certificate.ThumbprintMD5.Replace(":", "").ToUpper());
			Assert.AreEqual(
				"MIGfMA0GCSqGSIb3DQEBAQUAA4GNADCBiQKBgQC8ie/1HWHX7pu2QSM6yZ25A7c+" +
				"sIsdGDaMzzKpb8B4yJc4zXgtJuuYBEfvJIxZq9kKgaAkf+0G4FPokfMsnsOmXe0q" +
				"2eWUgdqvdsHx2W57Fni4HbqjS8WApo9JF189Jn+IIgC601xGbGIslVleHdl6WIBZ" +
				"dltsZxv/G9neAAGXhwIDAQAB",
				PemBody(certificate.PublicKey, "RSA PUBLIC KEY"));
			Assert.AreEqual(1024, certificate.PublicKeyLength);                             // Public-Key: (1024 bit)
			Assert.AreEqual(privateKey, certificate.PrivateKeyAvailable);
		}

		static string PemBody(string pem, string label)
		{
			StringAssert.StartsWith("-----BEGIN " + label + "-----", pem);
			return pem.Replace("-----BEGIN " + label + "-----", "").Replace("-----END " + label + "-----", "")
				.Replace("\r", "").Replace("\n", "");
		}

		[Test]
		public void PemAndDerFiles()
		{
			AssertLeaf(new Certificate(Data("leaf.pem")), false);
			AssertLeaf(new Certificate(Data("leaf.der")), false);
		}

		[Test]
		public void Blob()
		{
			AssertLeaf(new Certificate(File.ReadAllBytes(Data("leaf.der"))), false);
			AssertLeaf(new Certificate(File.ReadAllBytes(Data("leaf.pem"))), false);
		}

		[Test]
		public void PfxWithPassword()
		{
			AssertLeaf(new Certificate(CertStoreTypes.cstPFXFile, Data("leaf.pfx"), "test", "Test Leaf"), true);
			AssertLeaf(new Certificate(CertStoreTypes.cstPFXBlob, File.ReadAllBytes(Data("leaf.pfx")), "test", "Test Leaf"), true);
		}

		[Test]
		public void PfxWrongPassword()
		{
			Assert.Throws<IBizPayException>(() => new Certificate(CertStoreTypes.cstPFXFile, Data("leaf.pfx"), "wrong", "Test Leaf"));
		}

		// A store holding several certificates (leaf.pfx: the leaf, then the CA) gives the one its
		// subject or encoded form names: a whole subject in any case, else the first that holds the text.
		[Test]
		public void SubjectSelectsTheStoreCertificate()
		{
			byte[] pfx = File.ReadAllBytes(Data("leaf.pfx"));
			Certificate ca = new Certificate(CertStoreTypes.cstPFXBlob, pfx, "test", "o=ibizpay tests, cn=test ca");
			Assert.AreEqual("O=IBizPay Tests, CN=Test CA", ca.Subject);
			Assert.IsFalse(ca.PrivateKeyAvailable);
			Assert.AreEqual("O=IBizPay Tests, CN=Test CA", new Certificate(CertStoreTypes.cstPFXBlob, pfx, "test", "test ca").Subject);
			AssertLeaf(new Certificate(CertStoreTypes.cstPFXBlob, pfx, "test", "IBizPay Tests"), true);
			Assert.AreEqual("O=IBizPay Tests, CN=Test CA", new Certificate(CertStoreTypes.cstPFXBlob, pfx, "test", ca.EncodedB).Subject);
			AssertLeaf(new Certificate(CertStoreTypes.cstPFXFile, Data("leaf.pfx"), "test", File.ReadAllBytes(Data("leaf.pem"))), true);
			Certificate none = new Certificate(CertStoreTypes.cstPFXBlob, pfx, "test", "No Such Name");
			Assert.AreEqual("", none.Subject);
			Assert.AreEqual("", none.PublicKey);
		}

		[Test]
		public void MissingFileAndUnknownStoreType()
		{
			Assert.AreEqual(303, Assert.Throws<IBizPayException>(() => new Certificate(Data("missing.pem"))).Code);
			Assert.AreEqual(271, Assert.Throws<IBizPayException>(() => new Certificate((CertStoreTypes)5, "MY", "", "*")).Code);
		}

		// data/leaf.key.pem: openssl rsa -in leaf.key -traditional -des3 -passout pass:test; data/leaf.ssh.pub: ssh-keygen -y
		[Test]
		public void KeyFiles()
		{
			byte[] pem = File.ReadAllBytes(Data("leaf.pem"));
			byte[] key = File.ReadAllBytes(Data("leaf.key.pem"));
			byte[] both = new byte[pem.Length + key.Length];
			pem.CopyTo(both, 0);
			key.CopyTo(both, pem.Length);
			AssertLeaf(new Certificate((CertStoreTypes)7, both, "test", "*"), true);   // PEM key blob
			Certificate ssh = new Certificate((CertStoreTypes)10, File.ReadAllBytes(Data("leaf.ssh.pub")), "", "*");
			StringAssert.StartsWith("MIGfMA0GCSqGSIb3DQEBAQUAA4GNADCBiQKBgQC8ie/1HWHX7pu2QSM6yZ25A7c+", PemBody(ssh.PublicKey, "RSA PUBLIC KEY"));
		}

		[Test]
		public void UserStore()
		{
			X509Certificate2 leaf = new X509Certificate2(Data("leaf.der"));
			X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
			store.Open(OpenFlags.ReadWrite);
			store.Add(leaf);
			try
			{
				AssertLeaf(new Certificate(CertStoreTypes.cstUser, "MY", "", "Test Leaf"), false);
			}
			finally
			{
				store.Remove(leaf);
				store.Close();
			}
		}
	}
}
