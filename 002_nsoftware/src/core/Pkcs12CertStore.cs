/*
 * Loads a PKCS#12 store from bytes or from a file, decrypts its password-protected parts, and
 * keeps certificates and still-encrypted private keys for later lookup. c8 saves the password and
 * hands the bytes to ParsePfx, which walks the authenticated safe and passes each plain or
 * decrypted SafeContents to ParseSafeContents. Certificate bags go into the inherited wl list and
 * key bags into keyEntries. Every decryption uses the password saved by c8, so c8 must run first.
 * Keys and certificates are linked only through their LocalKeyId attribute text.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;

/****************************************************************
 * Internal PKCS#12 Representation
 */

namespace nsoftware.core
{
	internal class Pkcs12CertStore : ibp41kq
	{
		/// <summary>
		/// Overwritten by DecryptPrivateKeyInfo, dg and da as each decodes a key; dd reads it just
		/// after its own decrypt call, so those two steps must stay in that order.
		/// </summary>
		private String keyAlgorithm = ibp41d4.hx;
		/// <summary>
		/// Saved by c8 and read by DecryptPbe for every PBE decryption, both for encrypted safe
		/// contents and for private keys.
		/// </summary>
		private String password = ibp41d4.hx;
		/// <summary>
		/// Pkcs12KeyEntry objects in file order; FindKeyEntry returns the first whose localKeyId
		/// matches.
		/// </summary>
		private j2cs.ibp41d keyEntries = new j2cs.ibp41d();

		protected internal Pkcs12CertStore() : base()
		{
		}

		public override void c8(int storeType, byte[] store, String storePassword)
		{
			password = storePassword;
			// With storeType 2, store is turned into a file name by TextUtil.b and replaced by
			// that file's bytes, read in 64 KiB chunks; with any other type, store is parsed as
			// given.
			if(storeType == 2)
			{
				j2cs.ibp41f file = new j2cs.ibp41f(TextUtil.b(store));
				if(!file.b())
				{
					throw new LibraryException(303, "Could not open file (" + file.f() + ").");
				}

				ByteBuffer buffer = new ByteBuffer();
				var chunk = new byte[65536];
				int count;

				// Any failure while reading or closing becomes error 305; a file that fails b() is
				// reported earlier as 303.
				try
				{
					var input = new j2cs.ibp41e(file);

					while ((count = input.b8(chunk)) > 0)
					{
						buffer.c(chunk, 0, count);
					}

					input.cl();
				}
				catch (Exception)
				{
					throw new LibraryException(305, "Could not read file (" + file.f() + ").");
				}

				store = buffer.f();
			}

			ParsePfx(store);
		}

		private void ParsePfx(byte[] pfx)
		{
			var pfxData = new Pfx();
			pfxData.a(pfx);

			var authSafe = new AuthenticatedSafe();

			int i;
			ContentInfo contentInfo;
			EncryptedData encryptedData;
			String algorithm;
			ibp41g2 parameters;
			byte[] decrypted;

			// Only a DataContent authenticated safe is decoded; otherwise authSafe stays empty and
			// nothing is loaded, with no error.
			if (pfxData.b.b.inner is DataContent)
			{
				authSafe.a(((DataContent)pfxData.b.b.inner).a);
			}

			for (i = 0; i < authSafe.a.c(); i++)
			{
				contentInfo = (ContentInfo)authSafe.a.d(i);

				if (contentInfo.b.inner is DataContent)
				{
					ParseSafeContents(((DataContent)contentInfo.b.inner).a);
				}
				else if (contentInfo.b.inner is EncryptedData)
				{
					// Encrypted content is decrypted with the stored password, using the algorithm
					// OID and parameters of its encryption info, so a wrong password surfaces here
					// as error 271. Content of any other type is skipped.
					encryptedData = (EncryptedData)contentInfo.b.inner;
					algorithm = encryptedData.b.b.a.a;
					parameters = encryptedData.b.b.b;

					decrypted = DecryptPbe(encryptedData.b.c.a, algorithm, parameters);
					ParseSafeContents(decrypted);
				}
			}
		}

		private void ParseSafeContents(byte[] data)
		{
			var safeContents = new SafeContents();
			safeContents.a(data);

			for (int i = 0; i < safeContents.a.c(); ++i)
			{
				var bag = (SafeBag)safeContents.a.d(i);

				if (bag.b.inner is CertBag)
				{
					var certBag = (CertBag)bag.b.inner;
					// Only X.509 certificate bags are kept, each paired with its LocalKeyId so
					// that a key entry with the same id can be found.
					if (certBag.a.a.Equals(Oids.X509CertificateType))
					{
						var certificate = new ExtendedCertificateOrCertificate();
						certificate.a(((ibp41hi)certBag.b.inner).a);

						var certEntry = new ibp41bt();
						certEntry.a = GetBagAttribute(bag.c.a, Oids.LocalKeyId);
						certEntry.b = certificate;

						wl.Add(certEntry);
					}
				}
				else if (bag.b.inner is EncryptedPrivateKeyInfo)
				{
					// Only EncryptedPrivateKeyInfo bags become key entries, and they stay
					// encrypted until dd, dg or da decrypt them; other bag types are ignored.
					var keyEntry = new Pkcs12KeyEntry();
					keyEntry.localKeyId = GetBagAttribute(bag.c.a, Oids.LocalKeyId);
					keyEntry.friendlyName = GetBagAttribute(bag.c.a, Oids.FriendlyName);
					keyEntry.keyBag = (EncryptedPrivateKeyInfo)bag.b.inner;
					keyEntries.Add(keyEntry);
				}
			}
		}

		/// <summary>
		/// Returns the first value of the first attribute with this oid whose tag fits: OCTET
		/// STRING (4) for LocalKeyId, turned to text by TextUtil.e, or BMPString (30) for
		/// FriendlyName, decoded as UTF-16BE. A matching attribute with another tag is passed over,
		/// and if nothing fits the result is ibp41d4.hx.
		/// </summary>
		private String GetBagAttribute(j2cs.ibp41d attributes, String oid)
		{
			for (int i = 0; i < attributes.c(); ++i)
			{
				var attribute = (Pkcs9Attribute)attributes.d(i);
				if (attribute.a.a.Equals(oid))
				{
					var value = (ibp41g2)attribute.b.a.d(0);
					var bytes = value.uh;

					if (oid.Equals(Oids.LocalKeyId) == true && value.ug == 4)
					{
						return "" + TextUtil.e(bytes, 0, bytes.Length);
					}

					if (oid.Equals(Oids.FriendlyName) == true && value.ug == 30)
					{
						return TextUtil.a(value.uh, "UTF-16BE");
					}
				}
			}

			return ibp41d4.hx;
		}

		/// <summary>
		/// The last entry whose e value equals hash wins; failing that, "*" gives the last entry
		/// and any other name gives the first entry whose f text contains it. For example, with
		/// three entries, name "*" and hash equal to the second entry's value, the third entry is
		/// still returned, because "*" reassigns found on every pass.
		/// </summary>
		public override String dc(String name, byte[] hash)
		{
			ibp41bt found = null;
			for (int i = 0; i < wl.c(); ++i)
			{
				var entry = (ibp41bt)wl.d(i);

				if (name.Equals("*") == true)
				{
					found = entry;
				}
				else if (found == null && f(entry.b).IndexOf(name) > -1)
				{
					found = entry;
				}

				if (TextUtil.a(hash, e(entry.b)) == true)
				{
					found = entry;
				}
			}

			if (found == null)
			{
				return ibp41d4.hx;
			}

			return (ibp41kq.a(found.b));
		}

		/// <summary>
		/// keyBits sets the derived key length: 3-key triple DES gives 192 bits, so a 24-byte key,
		/// and 40-bit RC4 gives a 5-byte key. The IV is always 8 bytes, and RC4 does not use it. An
		/// OID outside the six leaves keyBits at 0 and returns ibp41d4.b.
		/// </summary>
		private byte[] DecryptPbe(byte[] data, String algorithm, ibp41g2 parameters)
		{
			int keyBits = 0;

			if (algorithm.Equals(Oids.PbeWithSha1And128BitRc4))
			{
				keyBits = 128;
			}
			else if (algorithm.Equals(Oids.PbeWithSha1And40BitRc4))
			{
				keyBits = 40;
			}
			else if (algorithm.Equals(Oids.PbeWithSha1And3KeyTripleDes))
			{
				keyBits = 192;
			}
			else if (algorithm.Equals(Oids.PbeWithSha1And2KeyTripleDes))
			{
				keyBits = 128;
			}
			else if (algorithm.Equals(Oids.PbeWithSha1And128BitRc2))
			{
				keyBits = 128;
			}
			else if (algorithm.Equals(Oids.PbeWithSha1And40BitRc2))
			{
				keyBits = 40;
			}

			// The parameters are re-encoded and decoded as Pkcs12PbeParams; the first field goes
			// to the generator, and the second is passed to both the key derivation and the IV
			// derivation.
			var encodedParams = parameters.a();
			var pbeParams = new Pkcs12PbeParams();
			pbeParams.a(encodedParams);

			var keyGenerator = new Pkcs12KeyGenerator();
			keyGenerator.a(pbeParams.a.a);
			keyGenerator.b("SHA1");
			keyGenerator.a(password);

			// Any failure in derivation or decryption is reported as a wrong password (271),
			// whatever its cause.
			try
			{
				var key = keyGenerator.a(pbeParams.b.a, keyBits / 8);
				var iv = keyGenerator.b(pbeParams.b.a, 8);

				if (algorithm.Equals(Oids.PbeWithSha1And128BitRc4) == true || algorithm.Equals(Oids.PbeWithSha1And40BitRc4) == true)
				{
					return ibp41ll.a(data, key);
				}
				else if (algorithm.Equals(Oids.PbeWithSha1And3KeyTripleDes) == true || algorithm.Equals(Oids.PbeWithSha1And2KeyTripleDes) == true)
				{
					return TripleDesDecryptor.Decrypt(data, key, iv);
				}
				else if (algorithm.Equals(Oids.PbeWithSha1And128BitRc2) == true || algorithm.Equals(Oids.PbeWithSha1And40BitRc2) == true)
				{
					return ibp41y.a(data, key, iv, keyBits);
				}

				return ibp41d4.b;
			}
			catch (Exception)
			{
				throw new LibraryException(271, "Cannot open certificate store: The specified password is not correct.");
			}
		}

		private Pkcs12KeyEntry FindKeyEntry(String localKeyId)
		{
			for (int i = 0; i < keyEntries.c(); i++)
			{
				var entry = (Pkcs12KeyEntry)keyEntries.d(i);
				if (entry.localKeyId.Equals(localKeyId) == true)
				{
					return entry;
				}
			}

			return null;
		}

		/// <summary>
		/// Decrypts the key found by LocalKeyId and labels it as an RSA or DSA private key through
		/// TextUtil.c; any other algorithm gives "". Every failure, including 271 from DecryptPbe,
		/// is rethrown as 289.
		/// </summary>
		public override String dd(String keyId, String keyPassword)
		{
			Pkcs12KeyEntry entry = FindKeyEntry(keyId);
			if (entry == null)
			{
				throw new LibraryException(289, "Unable to parse private key");
			}

			try
			{
				var key = DecryptPrivateKeyInfo(entry.keyBag);
				if (keyAlgorithm.Equals(Oids.RsaEncryption) == true)
				{
					return TextUtil.b(TextUtil.c(key, "RSA PRIVATE KEY"));
				}
				else if (keyAlgorithm.Equals(Oids.Dsa) == true)
				{
					return TextUtil.b(TextUtil.c(key, "DSA PRIVATE KEY"));
				}

				return "";
			}
			catch (Exception)
			{
				throw new LibraryException(289, "Unable to parse private key");
			}
		}

		/// <summary>
		/// For RSA, builds a fresh PrivateKeyInfo with version 0, the same OID and the inner key
		/// bytes, and re-encodes it; for DSA, returns the decrypted bytes through TextUtil.h; other
		/// algorithms give null.
		/// </summary>
		private byte[] DecryptPrivateKeyInfo(EncryptedPrivateKeyInfo keyBag)
		{
			byte[] decrypted = null;

			if (keyBag != null)
			{
				var algorithm = keyBag.a.a.a;
				var parameters = keyBag.a.b;

				decrypted = DecryptPbe(keyBag.b.a, algorithm, parameters);
			}

			var keyInfo = new PrivateKeyInfo();
			keyInfo.a(decrypted);

			keyAlgorithm = keyInfo.b.a.a;
			if (keyAlgorithm.Equals(Oids.RsaEncryption) == true)
			{
				var rsaKey = TextUtil.h(keyInfo.c.a);
				keyInfo = new PrivateKeyInfo();
				keyInfo.a.a = 0;
				keyInfo.b.a.a = keyAlgorithm;
				keyInfo.c.a = rsaKey;
				return TextUtil.h(keyInfo.a());
			}
			else if (keyAlgorithm.Equals(Oids.Dsa) == true)
			{
				return TextUtil.h(decrypted);
			}

			return null;
		}

		public override bool de(String keyId)
		{
			return FindKeyEntry(keyId) != null;
		}

		public override String df(String keyId)
		{
			var entry = FindKeyEntry(keyId);
			return entry == null ? ibp41d4.hx : entry.friendlyName;
		}

		/// <summary>
		/// Looks only at the first key entry and returns 1 for RSA, 2 for DSA, or -1 for another
		/// algorithm or an empty list. It must decrypt that key to read the OID, so a wrong
		/// password throws 271 here, uncaught.
		/// </summary>
		public override int dg()
		{
			if (keyEntries.c() > 0)
			{
				EncryptedPrivateKeyInfo keyBag;
				byte[] decrypted;
				String algorithm;
				ibp41g2 parameters;
				PrivateKeyInfo keyInfo;

				keyBag = ((Pkcs12KeyEntry)keyEntries.d(0)).keyBag;
				decrypted = null;
				algorithm = keyBag.a.a.a;
				parameters = keyBag.a.b;

				decrypted = DecryptPbe(keyBag.b.a, algorithm, parameters);

				keyInfo = new PrivateKeyInfo();
				keyInfo.a(decrypted);

				keyAlgorithm = keyInfo.b.a.a;

				if (keyAlgorithm.Equals(Oids.RsaEncryption) == true)
				{
					return 1;
				}
				else if (keyAlgorithm.Equals(Oids.Dsa) == true)
				{
					return 2;
				}
			}

			return (-1);
		}

		/// <summary>
		/// RSA keys are rebuilt from the eight integers of their RSAPrivateKey structure, and DSA
		/// keys from x in the key octets plus p, q and g from the algorithm parameters. Other
		/// algorithms return null, and any failure becomes 289.
		/// </summary>
		public override ibp41j6 da(String keyId, String keyPassword)
		{
			Pkcs12KeyEntry entry = FindKeyEntry(keyId);
			if (entry == null)
			{
				throw new LibraryException(289, "Unable to parse private key");
			}

			try
			{
				byte[] decrypted = null;

				if (entry.keyBag != null)
				{
					String algorithm = entry.keyBag.a.a.a;
					ibp41g2 parameters = entry.keyBag.a.b;
					decrypted = DecryptPbe(entry.keyBag.b.a, algorithm, parameters);
				}

				var keyInfo = new PrivateKeyInfo();
				keyInfo.a(decrypted);

				keyAlgorithm = keyInfo.b.a.a;

				if (keyAlgorithm.Equals(Oids.RsaEncryption) == true)
				{
					var rsaKey = new RsaPrivateKey();
					rsaKey.a(keyInfo.c.a);

					var modulus = new ibp41fs(1, rsaKey.b.a);
					var publicExponent = new ibp41fs(1, rsaKey.c.a);
					var privateExponent = new ibp41fs(1, rsaKey.d.a);
					var prime1 = new ibp41fs(1, rsaKey.e.a);
					var prime2 = new ibp41fs(1, rsaKey.f.a);
					var exponent1 = new ibp41fs(1, rsaKey.g.a);
					var exponent2 = new ibp41fs(1, rsaKey.h.a);
					var coefficient = new ibp41fs(1, rsaKey.i.a);

					ibp41b8 keySpec = new ibp41fl(modulus, publicExponent, privateExponent, prime1, prime2, exponent1, exponent2, coefficient);
					var keyFactory = ibp41jl.a("RSA");
					return keyFactory.d(keySpec);
				}
				else if (keyAlgorithm.Equals(Oids.Dsa) == true)
				{
					var dsaParams = new DsaParameters();
					dsaParams.a(keyInfo.b.b.a());

					var dsaKey = new IntegerValue();
					dsaKey.a(keyInfo.c.a);

					var x = new ibp41fs(1, dsaKey.a);
					var p = new ibp41fs(1, dsaParams.a.a);
					var q = new ibp41fs(1, dsaParams.b.a);
					var g = new ibp41fs(1, dsaParams.c.a);

					ibp41b8 keySpec = new ibp41dz(x, p, q, g);
					var keyFactory = ibp41jl.a("DSA");
					return keyFactory.d(keySpec);
				}
				else
				{
					return null;
				}
			}
			catch (Exception)
			{
				throw new LibraryException(289, "Unable to parse private key");
			}
		}

		/// <summary>
		/// Uses the same selection rule as dc, but returns h of the chosen entry, or null when none
		/// matches.
		/// </summary>
		public override ibp41lg db(String name, byte[] hash)
		{
			ibp41bt found = null;

			for (int i = 0; i < wl.c(); ++i)
			{
				var entry = (ibp41bt)wl.d(i);

				if (name.Equals("*") == true)
				{
					found = entry;
				}
				else if (found == null && f(entry.b).IndexOf(name) > -1)
				{
					found = entry;
				}

				if (TextUtil.a(hash, e(entry.b)) == true)
				{
					found = entry;
				}
			}

			if (found == null)
			{
				return null;
			}

			return h(found.b);
		}
	}
}
