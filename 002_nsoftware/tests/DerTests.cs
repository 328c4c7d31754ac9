using NUnit.Framework;
using nsoftware.core;

namespace nsoftware.Tests
{
	[TestFixture]
	public class DerTests
	{
		[Test]
		public void AlgorithmIdentifierRoundTrip()
		{
			AlgorithmIdentifier algorithm = new AlgorithmIdentifier();
			algorithm.a.a = Oids.RsaEncryption;
			byte[] encoded = algorithm.a();
			Assert.AreEqual(new byte[] { 0x30, 0x0D, 0x06, 0x09, 0x2A, 0x86, 0x48, 0x86, 0xF7, 0x0D, 0x01, 0x01, 0x01, 0x05, 0x00 }, encoded);

			AlgorithmIdentifier decoded = new AlgorithmIdentifier();
			decoded.a(encoded);
			Assert.AreEqual(Oids.RsaEncryption, decoded.a.a);
			Assert.IsTrue(decoded.b.b());
		}

		[Test]
		public void CertBagRoundTrip()
		{
			CertBag bag = new CertBag();
			bag.a.a = Oids.X509CertificateType;
			ibp41hi value = new ibp41hi();
			value.a = new byte[] { 0x30, 0x00 };
			bag.b.xg = value;

			CertBag decoded = new CertBag();
			decoded.a(bag.a());
			Assert.AreEqual(Oids.X509CertificateType, decoded.a.a);
			Assert.AreEqual(new byte[] { 0x30, 0x00 }, ((ibp41hi)decoded.b.xg).a);
		}
	}
}
