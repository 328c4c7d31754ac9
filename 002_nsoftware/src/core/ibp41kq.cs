using ibp41o = nsoftware.core.RegexMatcher;
using ibp41e = nsoftware.core.Ssh2RsaPrivateKeyReader;
using ibp41hf = nsoftware.core.Ssh2DsaPrivateKeyReader;
using ibp41jk = nsoftware.core.RsaPrivateKeyFileReader;
using ibp41dm = nsoftware.core.DsaPrivateKeyFileReader;
using ibp41in = nsoftware.core.RsaPublicKeyFileReader;
using ibp41fv = nsoftware.core.DsaPublicKeyFileReader;
using ibp41g = nsoftware.core.SshRsaPublicKeyReader;
using ibp41ef = nsoftware.core.SshDsaPublicKeyReader;
using System;
namespace nsoftware.core
{
	internal class ibp41kq : ibp41d4, IItemStore
	{
		private ibp41hv storeKey = null;
		private string keyName = ibp41d4.hx;
		private string password = ibp41d4.hx;
		protected internal nsoftware.core.j2cs.ibp41d wl = new nsoftware.core.j2cs.ibp41d();
		private string selectedSubject = ibp41d4.hx;
		private byte[] publicKeyBytes = ibp41d4.b;
		private int storeType = 0;
		private bool pfxStoreOpened = false;
		private System.IntPtr pfxStore = System.IntPtr.Zero;
		private System.IntPtr certContext = System.IntPtr.Zero;
		protected internal ibp41kq() : base(new object())
		{
		}
		public override void c7(bool disposing)
		{
			if (disposing)
			{
				b();
			}
			base.c7(disposing);
		}
		public virtual void c8(int type, byte[] data, string storePassword)
		{
			password = storePassword;
			storeType = type;
			LoadStore(type, data);
		}
		private void LoadStore(int type, byte[] data)
		{
			string text = TextUtil.b(data);
			bool isRaw;
			switch (type)
			{
				case 6:
				case 8:
				{
					isRaw = false;
					break;
				}
				default:
				{
					isRaw = type != 10 || !new nsoftware.core.j2cs.ibp41f(text).b();
					break;
				}
			}
			if (!isRaw)
			{
				data = ibp41g0.a(text);
				text = TextUtil.b(data);
			}
			ibp41o pem = new ibp41o(ibp41g0.f, 6);
			if (pem.a(text))
			{
				do 
				{
					string whole = pem.a(0);
					string label = pem.a(3);
					string keyType = pem.a(5);
					string keyKind = pem.a(7);
					string headers = pem.a(8);
					string body = pem.a(9);
					if (label == null || label.Length == 0)
					{
						switch (type)
						{
							case 6:
							case 7:
							case 8:
							case 9:
							{
								throw new LibraryException(271, "Cannot open certificate store: public key encoding method is unknown.");
							}
							case 10:
							{
								keyType = "SSH2 " + keyKind;
								break;
							}
						}
						if (password != null && password.Length > 0)
						{
							keyKind = "PRIVATE";
						}
						else
						{
							keyKind = "PUBLIC";
						}
					}
					if (label != null && TextUtil.b(label, "CERTIFICATE"))
					{
						ibp41bt entry = new ibp41bt();
						entry.b = ParseCertificate(ibp41g0.a(TextUtil.f(body)));
						wl.Add(entry);
					}
					else
					{
						if (TextUtil.b(keyKind, "PUBLIC"))
						{
							publicKeyBytes = TextUtil.f(whole);
						}
						storeKey = CreateKey(body, password, headers, keyKind, keyType, keyName);
					}
				}
				while (pem.b());
			}
			else
			{
				if (type == 8 || type == 9)
				{
					ibp41bt entry = new ibp41bt();
					entry.b = ParseCertificate(ibp41g0.a(data));
					wl.Add(entry);
				}
				else
				{
					if (type == 10)
					{
						ibp41o sshKey = new ibp41o(ibp41g0.h, 6);
						if (sshKey.a(text))
						{
							text = sshKey.a(2);
							data = TextUtil.f(text);
						}
						publicKeyBytes = data;
						storeKey = CreateKey(data, "", "", "PUBLIC", "SSH2 PUBLIC", keyName);
					}
					else
					{
						string message = "Cannot open certificate store: could not read store data.";
						throw new LibraryException(271, message);
					}
				}
			}
		}
		private ExtendedCertificateOrCertificate ParseCertificate(byte[] data)
		{
			ExtendedCertificateOrCertificate certificate = new ExtendedCertificateOrCertificate();
			certificate.a(data);
			return certificate;
		}
		private static ibp41hv CreateKey(string data, string keyPassword, string headers, string keyKind, string keyType, string name)
		{
			return CreateKey(TextUtil.f(data), keyPassword, headers, keyKind, keyType, name);
		}
		private static ibp41hv CreateKey(byte[] data, string keyPassword, string headers, string keyKind, string keyType, string name)
		{
			byte[] iv = null;
			string cipher = null;
			bool isPrivate = keyKind != null && TextUtil.b(keyKind, "PRIVATE");
			ibp41hv key = null;
			if (headers != null && headers.Length > 0)
			{
				ibp41o header = new ibp41o(ibp41g0.g, 6);
				if (header.a(headers))
				{
					do 
					{
						string headerName = header.a(1);
						string headerValue = header.a(2);
						if (headerValue != null && headerValue.Length > 0)
						{
							headerValue = headerValue.Trim();
							if (TextUtil.b(headerName, "DEK-Info"))
							{
								string[] parts = TextUtil.a(headerValue, ",", true);
								cipher = parts[0];
								iv = TextUtil.b(8, TextUtil.f(parts[1]));
							}
						}
					}
					while (header.b());
				}
			}
			data = ibp41g0.a(data);
			if (TextUtil.b(keyType, "SSH2 ENCRYPTED PRIVATE"))
			{
				Packet reader = new Packet(data);
				if (!(reader.h() == 1064303083))
				{
					string message = "Cannot open certificate store: invalid header in \"" + keyType + "\" data.";
					throw new LibraryException(271, message);
				}
				reader.h();
				string algorithm = reader.c();
				cipher = reader.c();
				data = reader.i();
				data = ibp41g0.a(data, keyPassword, cipher, null, true);
				algorithm = algorithm.ToLower();
				if (algorithm.StartsWith("if-modn{sign{rsa"))
				{
					key = new ibp41e(data, name);
				}
				else
				{
					if (algorithm.StartsWith("dl-modp{sign{dsa"))
					{
						key = new ibp41hf(data, name);
					}
				}
			}
			else
			{
				if (isPrivate)
				{
					data = ibp41g0.a(data, keyPassword, cipher, iv, false);
					if (TextUtil.b(keyType, "RSA PRIVATE"))
					{
						key = new ibp41jk(data, name);
					}
					else
					{
						if (TextUtil.b(keyType, "DSA PRIVATE"))
						{
							key = new ibp41dm(data, name);
						}
					}
				}
				else
				{
					if (TextUtil.b(keyType, "RSA PUBLIC"))
					{
						key = new ibp41in(data, name);
					}
					else
					{
						if (TextUtil.b(keyType, "DSA PUBLIC"))
						{
							key = new ibp41fv(data, name);
						}
						else
						{
							if (TextUtil.b(keyType, "SSH2 PUBLIC"))
							{
								Packet reader = new Packet(data);
								string algorithm = reader.c();
								if (TextUtil.b(algorithm, "ssh-rsa"))
								{
									key = new ibp41g(reader, name);
								}
								else
								{
									if (TextUtil.b(algorithm, "ssh-dss"))
									{
										key = new ibp41ef(reader, name);
									}
									else
									{
										string message = "Cannot open certificate store: unrecognized SSH public key algorithm.";
										throw new LibraryException(271, message);
									}
								}
							}
						}
					}
				}
			}
			if (!(key != null))
			{
				string message = "Cannot open certificate store: the private key format is unknown.";
				throw new LibraryException(271, message);
			}
			return key;
		}
		public RecordData c9(string subject, byte[] encoded)
		{
			ibp41bt found = null;
			for (int index = 0; index < wl.c(); index++)
			{
				ibp41bt candidate = (ibp41bt)wl.d(index);
				string candidateSubject = f(candidate.b);
				if (subject.Equals("*"))
				{
					found = candidate;
				}
				else
				{
					if (TextUtil.b(candidateSubject, subject))
					{
						found = candidate;
					}
					else
					{
						if (found == null && candidateSubject.ToLower().IndexOf(subject.ToLower()) > -1)
						{
							found = candidate;
						}
					}
				}
				if (TextUtil.a(encoded, e(candidate.b)))
				{
					found = candidate;
				}
			}
			RecordData info = new RecordData();
			if (publicKeyBytes != null && publicKeyBytes.Length > 0)
			{
				info.a(publicKeyBytes);
				if (storeKey.c() == 1)
				{
					info.f(ibp41km.vl);
				}
				else
				{
					if (storeKey.c() == 2)
					{
						info.f(ibp41km.vm);
					}
				}
			}
			else
			{
				if (found != null)
				{
					selectedSubject = f(found.b);
					info.a(e(found.b));
					info.e(c(found.b));
					info.a(j(found.b));
					info.a(l(found.b));
					info.i(b(found.b));
					info.d(found.a);
					info.f(d(found.b));
					info.a(k(found.b));
					info.c(i(found.b));
					info.h(m(found.b));
					info.b(selectedSubject);
					info.g(g(found.b));
				}
			}
			return info;
		}
		protected internal byte[] e(ExtendedCertificateOrCertificate certificate)
		{
			return TextUtil.h(certificate.a());
		}
		protected internal string c(ExtendedCertificateOrCertificate certificate)
		{
			System.DateTime date = DateUtil.a(certificate.a.a.e.a.a);
			return DateUtil.a(date, "dd-MMM-yyyy HH:mm:ss");
		}
		protected internal string j(ExtendedCertificateOrCertificate certificate)
		{
			System.DateTime date = DateUtil.a(certificate.a.a.e.b.a);
			return DateUtil.a(date, "dd-MMM-yyyy HH:mm:ss");
		}
		protected internal nsoftware.core.j2cs.ibp41d l(ExtendedCertificateOrCertificate certificate)
		{
			nsoftware.core.j2cs.ibp41d extensions = new nsoftware.core.j2cs.ibp41d();
			if (certificate.a.a.j.e)
			{
				Extensions list = new Extensions();
				list.a(certificate.a.a.j.uh);
				for (int index = 0; index < list.a.c(); index++)
				{
					Extension extension = (Extension)list.a.d(index);
					extensions.Add(new ibp41ew(extension.a.a, extension.c.a));
				}
			}
			return extensions;
		}
		protected internal string b(ExtendedCertificateOrCertificate certificate)
		{
			nsoftware.core.j2cs.ibp41d names = certificate.a.a.d.a.a;
			string result = ibp41d4.hx;
			for (int index = 0; index < names.c(); index++)
			{
				RelativeDistinguishedName relativeName = (RelativeDistinguishedName)names.d(index);
				nsoftware.core.j2cs.ibp41d attributes = relativeName.a;
				for (int attributeIndex = 0; attributeIndex < attributes.c(); attributeIndex++)
				{
					AttributeTypeAndValue attribute = (AttributeTypeAndValue)attributes.d(attributeIndex);
					string attributeName = attribute.a.a;
					string attributeValue = ibp41d4.hx;
					if (attribute.b.ug == 30)
					{
						attributeValue = TextUtil.a(attribute.b.uh, "UTF-16BE");
					}
					else
					{
						attributeValue = TextUtil.b(attribute.b.uh);
					}
					if (attributeValue.IndexOf(",") >= 0)
					{
						attributeValue = "\"" + attributeValue + "\"";
					}
					if (ibp41g0.b(attributeName) != null)
					{
						attributeName = ibp41g0.b(attributeName);
					}
					string previous = result;
					string[] parts = new string[5];
					parts[0] = previous;
					parts[1] = result.Length > 0 ? ", " : ibp41d4.hx;
					parts[2] = attributeName;
					parts[3] = "=";
					parts[4] = attributeValue;
					result = string.Concat(parts);
				}
			}
			return result;
		}
		protected internal static string a(ExtendedCertificateOrCertificate certificate)
		{
			byte[] keyData = certificate.a.a.g.a();
			string algorithm = certificate.a.a.g.a.a.a;
			if (algorithm.Equals(Oids.RsaEncryption))
			{
				keyData = TextUtil.c(keyData, "RSA PUBLIC KEY");
			}
			else
			{
				if (algorithm.Equals(Oids.Dsa))
				{
					keyData = TextUtil.c(keyData, "DSA PUBLIC KEY");
				}
			}
			return TextUtil.b(keyData);
		}
		protected internal string d(ExtendedCertificateOrCertificate certificate)
		{
			string algorithm = certificate.a.a.g.a.a.a;
			if (algorithm.Equals(Oids.RsaEncryption))
			{
				return ibp41km.vl;
			}
			else
			{
				if (algorithm.Equals(Oids.Dsa))
				{
					return ibp41km.vm;
				}
				else
				{
					return "";
				}
			}
		}
		protected internal int k(ExtendedCertificateOrCertificate certificate)
		{
			ibp41g2 publicKey = certificate.a.a.g.c;
			if (publicKey is RsaPublicKey)
			{
				return RoundedKeySize(((RsaPublicKey)publicKey).a.a);
			}
			else
			{
				if (publicKey is ibp41g4)
				{
					return RoundedKeySize(((ibp41g4)publicKey).a);
				}
				else return 0;
			}
		}
		private int RoundedKeySize(byte[] modulus)
		{
			int bits = new ibp41fs(modulus).j();
			return (bits + 7) / 8 * 8;
		}
		protected internal string i(ExtendedCertificateOrCertificate certificate)
		{
			byte[] serial = certificate.a.a.b.a;
			string hex = new ibp41fs(1, serial).k(16).ToUpper();
			for (int length = hex.Length; length < serial.Length * 2; length++)
			{
				hex = "0" + hex;
			}
			return hex;
		}
		protected internal string m(ExtendedCertificateOrCertificate certificate)
		{
			string algorithm = certificate.a.b.a.a;
			if (algorithm.Equals(Oids.Sha1WithRsaSignature))
			{
				return "sha1RSA";
			}
			else
			{
				if (algorithm.Equals(Oids.Sha1WithRsa))
				{
					return "RSA_SHA1RSA";
				}
				else
				{
					if (algorithm.Equals(Oids.DsaWithSha1))
					{
						return "DATA_STRUCTURE";
					}
					else
					{
						return algorithm;
					}
				}
			}
		}
		protected internal string f(ExtendedCertificateOrCertificate certificate)
		{
			nsoftware.core.j2cs.ibp41d names = certificate.a.a.f.a.a;
			string result = ibp41d4.hx;
			for (int index = 0; index < names.c(); index++)
			{
				RelativeDistinguishedName relativeName = (RelativeDistinguishedName)names.d(index);
				nsoftware.core.j2cs.ibp41d attributes = relativeName.a;
				for (int attributeIndex = 0; attributeIndex < attributes.c(); attributeIndex++)
				{
					AttributeTypeAndValue attribute = (AttributeTypeAndValue)attributes.d(attributeIndex);
					string attributeName = attribute.a.a;
					string attributeValue = ibp41d4.hx;
					if (attribute.b.ug == 30)
					{
						attributeValue = TextUtil.a(attribute.b.uh, "UTF-16BE");
					}
					else
					{
						attributeValue = TextUtil.b(attribute.b.uh);
					}
					if (attributeValue.IndexOf(",") >= 0)
					{
						attributeValue = "\"" + attributeValue + "\"";
					}
					if (ibp41g0.b(attributeName) != null)
					{
						attributeName = ibp41g0.b(attributeName);
					}
					string previous = result;
					string[] parts = new string[5];
					parts[0] = previous;
					parts[1] = result.Length > 0 ? ", " : ibp41d4.hx;
					parts[2] = attributeName;
					parts[3] = "=";
					parts[4] = attributeValue;
					result = string.Concat(parts);
				}
			}
			return result;
		}
		protected internal string g(ExtendedCertificateOrCertificate certificate)
		{
			switch (((CmsVersion)certificate.a.a.a.xg).a)
			{
				case 0:
				{
					return "V1";
				}
				case 1:
				{
					return "V2";
				}
				case 2:
				{
					return "V3";
				}
				default:
				{
					return "";
				}
			}
		}
		public virtual ibp41j6 da(string subject, string keyPassword)
		{
			if (storeKey != null)
			{
				return storeKey.b();
			}
			else return null;
		}
		public virtual ibp41lg db(string subject, byte[] encoded)
		{
			if (storeKey != null)
			{
				return storeKey.a();
			}
			else
			{
				ibp41bt found = null;
				for (int index = 0; index < wl.c(); index++)
				{
					ibp41bt candidate = (ibp41bt)wl.d(index);
					if (subject.Equals("*"))
					{
						found = candidate;
					}
					else
					{
						if (f(candidate.b).Equals(subject))
						{
							found = candidate;
						}
						else
						{
							if (found == null && f(candidate.b).IndexOf(subject) > -1)
							{
								found = candidate;
							}
						}
					}
					if (TextUtil.a(encoded, e(candidate.b)))
					{
						found = candidate;
					}
				}
				if (found == null)
				{
					return null;
				}
				return h(found.b);
			}
		}
		protected internal ibp41lg h(ExtendedCertificateOrCertificate certificate)
		{
			if (certificate == null)
			{
				return null;
			}
			ibp41lg publicKey = null;
			ibp41g2 keyInfo = certificate.a.a.g.c;
			try
			{
				if (keyInfo is RsaPublicKey)
				{
					ibp41jl factory = ibp41jl.a("RSA");
					ibp41fs modulus = new ibp41fs(1, ((RsaPublicKey)keyInfo).a.a);
					ibp41fs exponent = new ibp41fs(1, ((RsaPublicKey)keyInfo).b.a);
					publicKey = factory.c(new ibp41cc(modulus, exponent));
				}
				else
				{
					if (keyInfo is ibp41g4)
					{
						DsaParameters parameters = new DsaParameters();
						parameters.a(certificate.a.a.g.a.b.a());
						ibp41fs y = new ibp41fs(1, ((ibp41g4)keyInfo).a);
						ibp41fs p = new ibp41fs(1, parameters.a.a);
						ibp41fs q = new ibp41fs(1, parameters.b.a);
						ibp41fs g = new ibp41fs(1, parameters.c.a);
						ibp41b8 keySpec = new ibp41ej(y, p, q, g);
						ibp41jl factory = ibp41jl.a("DSA");
						publicKey = factory.c(keySpec);
					}
				}
			}
			catch (System.Exception)
			{
				string message = "Could not validate key data.";
				throw new LibraryException(280, message);
			}
			return publicKey;
		}
		public virtual string dc(string subject, byte[] encoded)
		{
			ibp41bt found = null;
			for (int index = 0; index < wl.c(); index++)
			{
				ibp41bt candidate = (ibp41bt)wl.d(index);
				if (subject.Equals("*"))
				{
					found = candidate;
				}
				else
				{
					if (f(candidate.b).Equals(subject))
					{
						found = candidate;
					}
					else
					{
						if (found == null && f(candidate.b).IndexOf(subject) > -1)
						{
							found = candidate;
						}
					}
				}
				if (TextUtil.a(encoded, e(candidate.b)))
				{
					found = candidate;
				}
			}
			byte[] keyData = ibp41d4.b;
			ibp41lg publicKey = null;
			string algorithm = ibp41d4.hx;
			if (found != null && found.b != null)
			{
				publicKey = h(found.b);
				algorithm = d(found.b);
			}
			else
			{
				if (storeKey != null)
				{
					publicKey = storeKey.a();
					if (storeKey.c() == 1)
					{
						algorithm = ibp41km.vl;
					}
					else
					{
						if (storeKey.c() == 2)
						{
							algorithm = ibp41km.vm;
						}
					}
				}
			}
			if (publicKey != null)
			{
				keyData = publicKey.c2();
			}
			if (algorithm.Equals(ibp41km.vl))
			{
				keyData = TextUtil.c(keyData, "RSA PUBLIC KEY");
			}
			else
			{
				if (algorithm.Equals(ibp41km.vm))
				{
					keyData = TextUtil.c(keyData, "DSA PUBLIC KEY");
				}
			}
			return TextUtil.b(keyData);
		}
		public virtual string dd(string subject, string keyPassword)
		{
			try
			{
				if (storeKey == null)
				{
					return null;
				}
				ibp41j6 privateKey = storeKey.b();
				byte[] keyData = ibp41d4.b;
				if (privateKey != null)
				{
					keyData = privateKey.c2();
				}
				switch (dg())
				{
					case 1:
					{
						keyData = TextUtil.c(keyData, "RSA PRIVATE KEY");
						break;
					}
					case 2:
					{
						keyData = TextUtil.c(keyData, "DSA PRIVATE KEY");
						break;
					}
				}
				return TextUtil.b(keyData);
			}
			catch (System.Exception)
			{
			}
			return null;
		}
		public virtual bool de(string subject)
		{
			try
			{
				if (storeKey == null)
				{
					return false;
				}
				return storeKey.b() != null;
			}
			catch (System.Exception)
			{
			}
			return false;
		}
		public virtual string df(string subject)
		{
			return ibp41d4.hx;
		}
		public virtual int dg()
		{
			if (storeKey == null)
			{
				if (wl.c() > 0)
				{
					return -1;
				}
				else
				{
					return 0;
				}
			}
			else return storeKey.c();
		}
		public ibp41km[] dh(string friendlyName)
		{
			nsoftware.core.j2cs.ibp41d chain = new nsoftware.core.j2cs.ibp41d();
			ExtendedCertificateOrCertificate certificate = null;
			for (int index = 0; index < wl.c(); index++)
			{
				ibp41bt entry = (ibp41bt)wl.d(index);
				if (entry.a.Equals(friendlyName))
				{
					certificate = entry.b;
				}
			}
			if (certificate != null)
			{
				chain.Add(new ibp41km(TextUtil.c(e(certificate), "CERTIFICATE")));
				AddIssuerChain(f(certificate), b(certificate), chain);
			}
			return (ibp41km[])chain.ToArray(typeof(ibp41km));
		}
		private void AddIssuerChain(string subject, string issuer, nsoftware.core.j2cs.ibp41d chain)
		{
			if (subject.Equals(issuer))
			{
				return ;
			}
			for (int index = 0; index < wl.c(); index++)
			{
				ibp41bt entry = (ibp41bt)wl.d(index);
				string entrySubject = f(entry.b);
				if (issuer.Equals(entrySubject))
				{
					chain.Add(new ibp41km(TextUtil.c(e(entry.b), "CERTIFICATE")));
					AddIssuerChain(f(entry.b), b(entry.b), chain);
					break;
				}
			}
		}
		public ibp41km[] di()
		{
			ibp41km[] certificates = new ibp41km[wl.c()];
			for (int index = 0; index < certificates.Length; index++)
			{
				ExtendedCertificateOrCertificate certificate = ((ibp41bt)wl.d(index)).b;
				certificates[index] = new ibp41km(TextUtil.c(e(certificate), "CERTIFICATE"));
			}
			return certificates;
		}
		public System.IntPtr dj()
		{
			if (certContext == System.IntPtr.Zero)
			{
				ibp41bt found = null;
				for (int index = 0; index < wl.Count; index++)
				{
					ibp41bt candidate = (ibp41bt)wl.d(index);
					if (f(candidate.b).Equals(selectedSubject))
					{
						found = candidate;
					}
				}
				certContext = ibp41g0.b(e(found.b));
				dk(b(f(found.b)));
			}
			return certContext;
		}
		public void dk(System.IntPtr context)
		{
			if (context == certContext)
			{
				return;
			}
			if (certContext != System.IntPtr.Zero)
			{
				nsoftware.Sys.Internal.Public.ibp41i.a(certContext);
			}
			if (context != System.IntPtr.Zero)
			{
				context = nsoftware.Sys.Internal.Public.ibp41i.c(context);
			}
			certContext = context;
		}
		private void ImportPrivateKey()
		{
			ibp41hd keyContainer = new ibp41hd();
			ibp41hd cleanupContainer = new ibp41hd();
			System.IntPtr memoryStore = System.IntPtr.Zero;
			nsoftware.Sys.Internal.Public.ibp41m pfxBlob = new nsoftware.Sys.Internal.Public.ibp41m();
			uint flags = 0;
			System.Version osVersion = System.Environment.OSVersion.Version;
			if (osVersion.Major == 5 && osVersion.Minor == 0)
			{
				flags = 32;
			}
			IExtendedValueSource rsaKey = (IExtendedValueSource)storeKey.wd;
			int keyBits = (rsaKey.bk().j() + 7) / 8 * 8;
			ByteBuffer blob = new ByteBuffer();
			blob.e(TextUtil.f(""));
			blob.e(TextUtil.f("RSA2"));
			blob.e(System.BitConverter.GetBytes(keyBits));
			blob.e(System.BitConverter.GetBytes(rsaKey.bd().i()));
			blob.c(ReverseBytes(rsaKey.bk().l()), 0, keyBits / 8);
			blob.c(ReverseBytes(rsaKey.be().l()), 0, keyBits / 16);
			blob.c(ReverseBytes(rsaKey.bf().l()), 0, keyBits / 16);
			blob.c(ReverseBytes(rsaKey.bg().l()), 0, keyBits / 16);
			blob.c(ReverseBytes(rsaKey.bh().l()), 0, keyBits / 16);
			blob.c(ReverseBytes(rsaKey.bi().l()), 0, keyBits / 16);
			blob.c(ReverseBytes(rsaKey.bj().l()), 0, keyBits / 8);
			byte[] blobBytes = blob.f();
			string containerName = "pem_key_" + blobBytes.GetHashCode();
			try
			{
				try
				{
					keyContainer.a(null, containerName, flags);
				}
				catch
				{
					flags = 32;
					keyContainer.a(null, containerName, flags);
				}
				keyContainer.a(blobBytes, 1);
				char[] containerChars = TextUtil.a(containerName);
				bool success = nsoftware.Sys.Internal.Public.ibp41i.a(certContext, 1, flags, containerChars);
				if (!success)
				{
					throw new LibraryException(282, "Can't set key provider info.");
				}
				memoryStore = nsoftware.Sys.Internal.Public.ibp41i.a(2, 0, System.IntPtr.Zero, 0, null);
				pfxBlob.a(3000);
				success = nsoftware.Sys.Internal.Public.ibp41i.a(memoryStore, certContext, 3);
				if (!success)
				{
					throw new ibp41li(nsoftware.Sys.Internal.Public.ibp41v.a(), "Can't add certificate to store.");
				}
				nsoftware.Sys.Internal.Public.ibp41h exportBlob = pfxBlob.a();
				success = nsoftware.Sys.Internal.Public.ibp41i.a(memoryStore, ref exportBlob, "-", 4);
				if (!success)
				{
					throw new ibp41li(nsoftware.Sys.Internal.Public.ibp41v.a(), "Can't export certificate.");
				}
				try
				{
					pfxStore = nsoftware.Sys.Internal.Public.ibp41l.a(exportBlob, "-");
				}
				catch (nsoftware.Sys.Internal.Public.ibp41f ex)
				{
					throw new LibraryException((System.Exception)ex, 271, ex.Message);
				}
				pfxStoreOpened = true;
			}
			finally
			{
				System.GC.KeepAlive(pfxBlob);
				if (memoryStore != System.IntPtr.Zero)
				{
					nsoftware.Sys.Internal.Public.ibp41i.a(memoryStore, 0);
				}
				cleanupContainer.a(null, containerName, flags | 16);
			}
		}
		public System.IntPtr b(string issuer)
		{
			if (pfxStore == System.IntPtr.Zero)
			{
				if (certContext != System.IntPtr.Zero && storeKey != null && storeKey is ibp41ia)
				{
					this.ImportPrivateKey();
				}
				else
				{
					return certContext;
				}
			}
			try
			{
				return nsoftware.Sys.Internal.Public.ibp41l.a(pfxStore, issuer, null);
			}
			catch (nsoftware.Sys.Internal.Public.ibp41f ex)
			{
				throw new LibraryException((System.Exception)ex, 274, ex.Message);
			}
		}
		private static byte[] ReverseBytes(byte[] data)
		{
			System.Array.Reverse(data, 0, data.Length);
			return data;
		}
		protected internal void b()
		{
			if (certContext != System.IntPtr.Zero)
			{
				nsoftware.Sys.Internal.Public.ibp41i.a(certContext);
			}
			if (pfxStoreOpened)
			{
				nsoftware.Sys.Internal.Public.ibp41l.q(pfxStore);
			}
			if (pfxStore != System.IntPtr.Zero)
			{
				nsoftware.Sys.Internal.Public.ibp41i.a(pfxStore, 0);
			}
			pfxStore = System.IntPtr.Zero;
			pfxStoreOpened = false;
			certContext = System.IntPtr.Zero;
		}
	}
}
