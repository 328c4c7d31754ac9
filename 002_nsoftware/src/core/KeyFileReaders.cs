using System;

namespace nsoftware.core
{
	// Readers of the key files a certificate store opens (PEM "RSA/DSA PRIVATE/PUBLIC KEY", SSH2 keys).
	// Each fills the private key (wd), the public key (we) and the algorithm (wf: 1 RSA, 2 DSA) of ibp41hv.
	internal abstract class KeyFileReader : ibp41hv
	{
		protected void SetRsa(ibp41fs n, ibp41fs e, ibp41fs d, ibp41fs p, ibp41fs q)
		{
			ibp41fs one = ibp41fs.hg;
			if (d != null)
				wd = a("RSA", null).d(new ibp41fl(n, e, d, p, q, d.c(p.h(one)), d.c(q.h(one)), q.a(p)));
			we = a("RSA", null).c(new ibp41cc(n, e));
			wf = 1;
		}

		protected void SetDsa(ibp41fs p, ibp41fs q, ibp41fs g, ibp41fs y, ibp41fs x)
		{
			if (y == null)
				y = g.b(x, p);
			if (x != null)
				wd = a("DSA", null).d(new ibp41dz(x, p, q, g));
			we = a("DSA", null).c(new ibp41ej(y, p, q, g));
			wf = 2;
		}

		protected static ibp41fs Integer(ibp41de reader)
		{
			return new ibp41fs(1, reader.c());
		}

		// SSH2 (ssh.com) integer: bit count, then the magnitude
		protected static ibp41fs BitInteger(Packet reader)
		{
			return new ibp41fs(1, reader.ReadBitLengthPrefixedBytes());
		}

		// SSH wire integer: byte count, then two's complement bytes
		protected static ibp41fs WireInteger(Packet reader)
		{
			return new ibp41fs(reader.i());
		}

		// Enters the outer SEQUENCE; a PKCS#8 / SubjectPublicKeyInfo wrapper (a SEQUENCE where the key
		// itself starts with an INTEGER) is opened and its algorithm parameters are returned in parameters.
		protected static ibp41de Open(byte[] der, bool isPrivate, out byte[] parameters)
		{
			parameters = null;
			ibp41de reader = new ibp41de(der);
			reader.q();
			byte[] rest = null;
			if (isPrivate)
			{
				ibp41de probe = new ibp41de(der);
				probe.q();
				probe.c();
				if (probe.d() == 0x30)
				{
					reader.c();
					rest = reader.c();
				}
			}
			else if (reader.d() == 0x30)
			{
				rest = reader.c();
			}
			if (rest == null)
				return reader;
			ibp41de algorithm = new ibp41de(rest);
			algorithm.c();
			if (!algorithm.n() && algorithm.d() == 0x30)
				parameters = algorithm.c();
			byte[] key = isPrivate ? reader.c() : reader.aa();
			if (!isPrivate)
				key = TextUtil.h(key, 1, key.Length - 1);
			reader = new ibp41de(key);
			if (reader.d() == 0x30)
				reader.q();
			return reader;
		}
	}

	// ibp41ia: the RSA private key readers, whose key the store can import into CryptoAPI
	internal abstract class ibp41ia : KeyFileReader
	{
	}

	// "RSA PRIVATE KEY": PKCS#1 RSAPrivateKey, or the PKCS#8 PrivateKeyInfo that holds one
	internal class RsaPrivateKeyFileReader : ibp41ia
	{
		internal RsaPrivateKeyFileReader(byte[] der, string name)
		{
			byte[] parameters;
			ibp41de reader = Open(der, true, out parameters);
			reader.c(); // version
			ibp41fs n = Integer(reader), e = Integer(reader), d = Integer(reader);
			SetRsa(n, e, d, Integer(reader), Integer(reader));
		}
	}

	// "SSH2 ENCRYPTED PRIVATE KEY" with an if-modn{sign{rsa...}} key: length, then e, d, n, u, p, q
	internal class Ssh2RsaPrivateKeyReader : ibp41ia
	{
		internal Ssh2RsaPrivateKeyReader(byte[] data, string name)
		{
			Packet reader = new Packet(data);
			reader.h();
			ibp41fs e = BitInteger(reader), d = BitInteger(reader), n = BitInteger(reader);
			BitInteger(reader);
			SetRsa(n, e, d, BitInteger(reader), BitInteger(reader));
		}
	}

	// "DSA PRIVATE KEY": OpenSSL SEQUENCE {0, p, q, g, y, x}, or a PKCS#8 PrivateKeyInfo
	internal class DsaPrivateKeyFileReader : KeyFileReader
	{
		internal DsaPrivateKeyFileReader(byte[] der, string name)
		{
			byte[] parameters;
			ibp41de reader = Open(der, true, out parameters);
			if (parameters == null)
			{
				reader.c(); // version
				ibp41fs p = Integer(reader), q = Integer(reader), g = Integer(reader), y = Integer(reader);
				SetDsa(p, q, g, y, Integer(reader));
			}
			else
			{
				ibp41de values = new ibp41de(parameters);
				ibp41fs p = Integer(values), q = Integer(values), g = Integer(values);
				SetDsa(p, q, g, null, Integer(reader));
			}
		}
	}

	// "SSH2 ENCRYPTED PRIVATE KEY" with a dl-modp{sign{dsa...}} key: length, 0, then p, g, q, y, x
	internal class Ssh2DsaPrivateKeyReader : KeyFileReader
	{
		internal Ssh2DsaPrivateKeyReader(byte[] data, string name)
		{
			Packet reader = new Packet(data);
			reader.h();
			reader.h();
			ibp41fs p = BitInteger(reader), g = BitInteger(reader), q = BitInteger(reader), y = BitInteger(reader);
			SetDsa(p, q, g, y, BitInteger(reader));
		}
	}

	// "RSA PUBLIC KEY": PKCS#1 RSAPublicKey, or the SubjectPublicKeyInfo that holds one
	internal class RsaPublicKeyFileReader : KeyFileReader
	{
		internal RsaPublicKeyFileReader(byte[] der, string name)
		{
			byte[] parameters;
			ibp41de reader = Open(der, false, out parameters);
			ibp41fs n = Integer(reader);
			SetRsa(n, Integer(reader), null, null, null);
		}
	}

	// "DSA PUBLIC KEY": SubjectPublicKeyInfo with the DSA parameters and the INTEGER y
	internal class DsaPublicKeyFileReader : KeyFileReader
	{
		internal DsaPublicKeyFileReader(byte[] der, string name)
		{
			byte[] parameters;
			ibp41de reader = Open(der, false, out parameters);
			if (parameters == null)
				throw new LibraryException(271, "Cannot open certificate store: DSA public key without parameters.");
			ibp41de values = new ibp41de(parameters);
			ibp41fs p = Integer(values), q = Integer(values), g = Integer(values);
			SetDsa(p, q, g, Integer(reader), null);
		}
	}

	// "ssh-rsa" public key blob, read after its algorithm name: e, n
	internal class SshRsaPublicKeyReader : KeyFileReader
	{
		internal SshRsaPublicKeyReader(Packet reader, string name)
		{
			ibp41fs e = WireInteger(reader);
			SetRsa(WireInteger(reader), e, null, null, null);
		}
	}

	// "ssh-dss" public key blob, read after its algorithm name: p, q, g, y
	internal class SshDsaPublicKeyReader : KeyFileReader
	{
		internal SshDsaPublicKeyReader(Packet reader, string name)
		{
			ibp41fs p = WireInteger(reader), q = WireInteger(reader), g = WireInteger(reader);
			SetDsa(p, q, g, WireInteger(reader), null);
		}
	}
}
