using System;
using NUnit.Framework;
using nsoftware.core;

namespace nsoftware.Tests
{
	[TestFixture]
	public class BigIntegerTests
	{
		[Test]
		public void MagnitudeConstructorKeepsSignByteInToByteArray()
		{
			Assert.AreEqual(new byte[] { 0x00, 0xFF }, new ibp41fs(1, new byte[] { 0xFF }).l());
		}

		[Test]
		public void ByteConstructorReadsTwosComplement()
		{
			ibp41fs value = new ibp41fs(new byte[] { 0xFF, 0x00 });
			Assert.AreEqual("-256", value.k(10));
			Assert.AreEqual(new byte[] { 0xFF, 0x00 }, value.l());
		}

		[Test]
		public void ModIsNeverNegative()
		{
			Assert.AreEqual(new ibp41fs("3"), new ibp41fs("-7").c(new ibp41fs("5")));
		}

		[Test]
		public void ModInverseAndModPow()
		{
			Assert.AreEqual(new ibp41fs("4"), new ibp41fs("3").a(new ibp41fs("11")));
			Assert.AreEqual(new ibp41fs("445"), new ibp41fs("4").b(new ibp41fs("13"), new ibp41fs("497")));
		}

		[Test]
		public void BitLengthAndPow()
		{
			Assert.AreEqual(8, new ibp41fs(1, new byte[] { 0x80 }).j());
			Assert.AreEqual(161, ibp41fs.a(2).h(160).j());
		}

		[Test]
		public void HexStringRoundTrip()
		{
			Assert.AreEqual("ff00", new ibp41fs("FF00", 16).k(16));
		}

		[Test]
		public void RandomPrimeHasRequestedLength()
		{
			ibp41fs prime = new ibp41fs(128, 50, new Random(7));
			Assert.AreEqual(128, prime.j());
			Assert.IsTrue(prime.i(50));
			Assert.IsFalse(new ibp41fs("561").i(50));
		}
	}
}
