using ibp41in = nsoftware.core.RsaPublicKeyFileReader;
using System;
using System.Collections;
using System.Security.Cryptography;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
    /// <summary>
    /// Represents a security certificate.
    /// </summary>
    internal class ibp41km:ibp41d4, ICloneable, IStringListSource
    {
	string[] IStringListSource.a() { string[] ak = new string[4]; ak[0] = "StoreType"; ak[1] = "Store"; ak[2] = "StorePassword"; ak[3] = "Subject"; return ak;}
	bool IStringListSource.b() { return true; }
	private byte[] encoded = ibp41d4.b;
	private byte[] store = TextUtil.f("MY");
	private String keyPassword = ibp41d4.hx;
	private String storePassword = "";
	private String subject = ibp41d4.hx;
	private int keyAlgorithm = -1;
	private int storeType = 0;
		
	private RecordData certInfo = null;
	private nsoftware.core.j2cs.ibp41d extensions = null;
	private IItemStore provider = null;

	private bool isNew = false;

	// Constant values for key usage extension checking
	protected internal static int[] vj =
		{
			0x80, 0x40, 0x20, 0x10,
			0x08, 0x04, 0x02, 0x01
		};
	protected internal static String[] vk = 
		{
			"Digital Signatures", "Key Authentication", "Key Encryption", "Data Encryption",
			"Key Agreement", "Certificate Signing", "Key Signing", "Encryption Only"
		};

	/// <summary>A constant representing a type of RSA key.</summary>
	public static String vl = "RSA_RSA";

	/// <summary>A constant representing a type of DSA key.</summary>
	public static String vm = "X957_DSA";
		/// <summary>
        /// Constructs a new Certificate object.
        /// </summary>
		public ibp41km():base(new object())
		{
			isNew = true;
			certInfo = new RecordData();
		}

		/// <summary>
		/// Constructs a new Certificate object.
		/// </summary>
		/// <param name="storeType">The type of certificate store where the certificate is stored.
		/// </param>
		/// <param name="store">Specifies the certificate store to use.
		/// </param>
		/// <param name="storePassword">The password associated with the specified store.
		/// </param>
		/// <param name="subject">The subject of the certificate to load.
		/// </param>
		/// <param name="encoded">The encoded certificate.
		/// </param>
		public ibp41km(int storeType, byte[] store, String storePassword, String subject, byte[] encoded) : this()
		{
			isNew = false;
			this.Load(storeType, store, storePassword, subject, encoded);
		}

		/// <summary>
		/// Constructs a new Certificate object.
		/// </summary>
		/// <param name="storeType">The type of certificate store where the certificate is stored.
		/// </param>
		/// <param name="store">Specifies the certificate store to use.
		/// </param>
		/// <param name="storePassword">The password associated with the specified store.
		/// </param>
		/// <param name="subject">The subject of the certificate to load.
		/// </param>
		public ibp41km(int storeType, byte[] store, String storePassword, String subject) : this(
			storeType, store, storePassword, subject, ibp41d4.b
			)
		{
		}

		/// <summary>
		/// Constructs a new Certificate object.
		/// </summary>
		/// <param name="storeType">The type of certificate store where the certificate is stored.
		/// </param>
		/// <param name="store">Specifies the certificate store to use.
		/// </param>
		/// <param name="storePassword">The password associated with the specified store.
		/// </param>
		/// <param name="subject">The subject of the certificate to load.
		/// </param>
		public ibp41km(int storeType, String store, String storePassword, String subject) : this(
			storeType, TextUtil.f(store), storePassword, subject, ibp41d4.b
			)
		{
		}

		/// <summary>
		/// Constructs a new Certificate object.
		/// </summary>
		/// <param name="storeType">The type of certificate store where the certificate is stored.
		/// </param>
		/// <param name="store">Specifies the certificate store to use.
		/// </param>
		/// <param name="storePassword">The password associated with the specified store.
		/// </param>
		/// <param name="encoded">The encoded certificate.
		/// </param>
		public ibp41km(int storeType, String store, String storePassword, byte[] encoded) : this(
			storeType, TextUtil.f(store), storePassword, ibp41d4.hx, encoded
			)
		{
		}

		/// <summary>
		/// Constructs a new Certificate object.
		/// </summary>
		/// <param name="storeType">The type of certificate store where the certificate is stored.
		/// </param>
		/// <param name="store">Specifies the certificate store to use.
		/// </param>
		/// <param name="storePassword">The password associated with the specified store.
		/// </param>
		/// <param name="encoded">The encoded certificate.
		/// </param>
		public ibp41km(int storeType, byte[] store, String storePassword, byte[] encoded) : this(
			storeType, store, storePassword, ibp41d4.hx, encoded
			)
		{
		}
		
		/// <summary>
		/// Constructs a new Certificate object.
		/// </summary>
		/// <param name="encoded">The encoded certificate.
		/// </param>
		public ibp41km(byte[] encoded) : this(
			9, encoded, ibp41d4.hx, "*", ibp41d4.b
			)
		{
		}

		/// <summary>
		/// Constructs a new Certificate object.
		/// </summary>
		/// <param name="file">the certificate file.
		/// </param>
		public ibp41km(String file)
			: this(8, TextUtil.f(file), ibp41d4.hx, "*", ibp41d4.b)
		{}

		private void Load(int storeType, byte[] store, String storePassword, String subject, byte[] encoded)
		{
			this.storeType = storeType;
			this.store = TextUtil.h(store);
			this.storePassword = storePassword;
			this.subject = subject;
			this.encoded = TextUtil.h(encoded);
			keyPassword = storePassword;

			if (storeType >= 6) 
			{
				provider = new ibp41kq();
			} 
			else if (ibp41d4.q) 
			{
				provider = new ibp41fc();
			} 
			else if (storeType == 3 || storeType == 2) 
			{
				provider = new Pkcs12CertStore();
			}
			else if (storeType == 0 || storeType == 1)
			{
				provider = new ibp41iv();
			}
			else
			{
				throw new LibraryException(271, "Store type not supported.");
			}
			
			provider.c8(storeType, store, storePassword);

			certInfo = provider.c9(subject, encoded);
		}
		
		/// <summary>
		/// The name of the certificate store where the certificate was found.
		/// </summary>
		public byte[] ah()
		{
			return store;
		}

		/// <summary>
		/// The password used to open the certificate store.
		/// </summary>
		public String ac()
		{
			return storePassword;
		}

		/// <summary>
		/// Specifies how the certificate will be loaded.
		/// </summary>
		public int m()
		{
			return this.storeType;
		}

		/// <summary>
		/// <i>This property is not available.</i>
		/// </summary>
		public void b(int value)
		{}

		public void b(byte[] value)
		{}

		public void b(byte[] value, int offset, int length)
		{}

		public void c(String value)
		{}

		public void a(byte[] value)
		{}

		public void a(byte[] value, int offset, int length)
		{}

		public void d(String value)
		{}		

		/// <summary>
		/// The certificate chain.
		/// </summary>
		/// <returns>certificate chain</returns>
		public ibp41km[] v()
		{
			try 
			{
				return provider.dh(certInfo.g());
			}
			catch(Exception e) 
			{
				throw new LibraryException(274, "Unable to retrieve certificate chain: " + LibraryException.c(e));
			}
		}

		/// <summary>
		/// The encoded certificate.
		/// </summary>
		/// <returns>encoded certificate</returns>
		public byte[] r()
		{
			if (encoded == null || encoded.Length == 0)
			{
				byte[] data = z();
				if (storeType == 10)
				{
					encoded = data;
				}
				else if (data.Length > 0)
				{
					encoded = TextUtil.c(data, "CERTIFICATE");
				}
			}
			return encoded;
		}

		/// <summary>
		/// The data encoding of the certificate.
		/// </summary>
		/// <returns>data encoding</returns>
		public byte[] z()
		{
			return (null != certInfo) ? certInfo.d() : ibp41d4.b;
		}

		/// <summary>
		/// The name stored under the OID 1.3.6.1.4.1.311.20.2.3 in the certificate's extensions.
		/// </summary>
		/// <returns>name</returns>
		public String d() 
		{ 
			String result = ibp41d4.hx;
			byte[] value = f(Oids.SubjectAltName);

			if (value != null && value.Length > 0) {
				ibp41de reader = new ibp41de(value);
				reader.q();
				if (reader.t() == 4)
					reader.q();
				reader.q();
				String oid = reader.a();
				byte[] name = null;
	
				if (oid.Equals("1.3.6.1.4.1.311.20.2.3")) {
					reader.q();
					name = reader.c();
				}
                
				if (name != null) {
					int length;
					for (length=0; length<name.Length && name[length]!=0; length++);
					if (result.Length > 0)
						result += ", ";
					result += TextUtil.d(name, 0, length);
				}
			}
			return result;
		}

		/// <summary>
		/// The value of the extension with the specified identifier.
		/// </summary>
		/// <returns>extension value</returns>
		public byte[] f(String oid)
		{
			byte[] result = ibp41d4.b;

			if (extensions == null)
				ag();

			if (extensions != null) {
				for(int index=0; index < extensions.c(); ++index) {
					ibp41ew extension = (ibp41ew)extensions.b(index);
					if (oid.Equals(extension.b())) {
						result = extension.a();
						break;
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Sets the value of the extension with the specified identifier.
		/// </summary>
		public void a(String oid, byte[] value)
		{
			if (!isNew)
				throw new LibraryException(202, "This property may not be set when a certificate is loaded.");

			if (extensions == null)
				ag();

			if (extensions != null) {
				for(int index=0; index < extensions.c(); ++index) {
					ibp41ew extension = (ibp41ew)extensions.b(index);
					if (oid.Equals(extension.b())) {
						extension.a(value);
						return;
					}
				}
				extensions.Add(new ibp41ew(oid, TextUtil.h(value)));
			}
		}

		/// <summary>
		/// The extensions of this certificate.
		/// </summary>
		/// <returns>extensions</returns>
		public nsoftware.core.j2cs.ibp41d ag()
		{
			if (extensions == null && null != certInfo)
				extensions = certInfo.k();
			return extensions;
		}

		/// <summary>
		/// The Microsoft Certificate Template setting.
		/// </summary>
		/// <returns>MS certificate template string</returns>
		public String ae()
		{
			byte[] value = f(Oids.ExtendedKeyUsage);

			if (value != null && value.Length > 0)
			{
				String result = ibp41d4.hx;
				ExtKeyUsage templates = new ExtKeyUsage();
				templates.a(value);

				for (int index=0; index<templates.xh.c(); index++)
				{
					result += (result.Length > 0 ? ", " : ibp41d4.hx) +
						((ibp41dh)templates.xh.d(index)).a;
				}
				return result;
			}
			else
			{
				return ibp41d4.hx;
			}
		}

		/// <summary>
		/// The MS Certificate Template value of a client certificate.
		/// </summary>
		public void g(String value)
		{
			if (!isNew)
				throw new LibraryException(202, "This property may not be set when a certificate is loaded.");
			
			ExtKeyUsage templates = new ExtKeyUsage();
			String[] names = TextUtil.c(value, ",");

			for (int index=0; index<names.Length; index++)
			{
				String name = names[index].Trim();
				ibp41dh template = new ibp41dh();
				template.a = name;
				templates.a(template);
			}
			a(Oids.ExtendedKeyUsage, templates.a());
		}

		/// <summary>
		/// EFS information in the certificate, if any.
		/// </summary>
		/// <returns>EFS information</returns>
		public String ad() {
			byte[] value = f(Oids.AuthorityKeyIdentifier);
            
			// Build EFS string
			if (value != null && value.Length > 0) {
				ibp41de reader = new ibp41de(value);
				reader.q(); reader.c(); reader.q(); reader.q(); reader.q();

				while (!reader.n()) {
					ibp41de item = new ibp41de(reader.c());
					item.q();
					if (item.a().Equals(Oids.CommonName)) {
						return TextUtil.b(item.c());
					}
				}
			}
			return ibp41d4.hx;
		}

		/// <summary>
		/// The date from which the certificate is valid.
		/// </summary>
		/// <returns>string represents the ValidFrom DateTime</returns>
		public String a()
		{
			return ((null != certInfo) ? certInfo.b() : ibp41d4.hx);
		}

		/// <summary>
		/// The date until which the certificate is valid.
		/// </summary>
		/// <returns>string represents the ValidTo DateTime</returns>
		public String f()
		{
			return ((null != certInfo) ? certInfo.i() : ibp41d4.hx);
		}

		/// <summary>
		/// Indicates whether or not the certificate is valid.
		/// </summary>
		/// <returns>indicator that certificate is valid</returns>
		public int aa()
		{
			System.DateTime now = DateUtil.a(DateUtil.b("dd-MMM-yyyy HH:mm:ss"));
			System.DateTime validFrom = DateUtil.a(this.a());
			System.DateTime validTo = DateUtil.a(this.f());
			if (now.CompareTo(validFrom) < 0) return -1;		// not yet valid
			else if (now.CompareTo(validTo) > 0) return 1;		// expired
			else return 0;
		}

		/// <summary>
		/// The subject of the certificate.
		/// </summary>
		/// <returns>subject of the certificate</returns>
		public String w()
		{
			return ((null != certInfo) ? certInfo.e() : subject);
		}

		/// <summary>
		/// The full name or person issuing the certificate. The
		/// information contained in appropriate fields in the certificate's
		/// Issuer field.
		/// </summary>
		/// <returns>issuer of the certificate</returns>
		public String i()
		{
			return ((null != certInfo) ? certInfo.a() : ibp41d4.hx);
		}

		/// <summary>
		/// The complete X500 distinguished name of the certificate's issuer.
		/// </summary>
		/// <returns>the complete (x500) DN of the issuer</returns>
		public String j()
		{
			return provider.df(certInfo.g());
		}


		/// <summary>
		/// Returns True if the private key of this certificate is loaded in memory.
		/// </summary>
		/// <returns>true if the private key of this certificate is loaded</returns>
		public bool u()
		{
			return provider.de(certInfo.g());
		}

		/// <summary>
		/// Returns the private key.
		/// </summary>
		/// <returns>private key</returns>
		public String af()
		{
			return provider.dd(certInfo.g(), keyPassword);
		}

		/// <summary>
		/// Returns the Base64 Public Key.
		/// </summary>
		/// <returns>public key</returns>
		public String c()
		{
			return provider.dc(subject, encoded);
		}

		/// <summary>
		/// Returns the Certificate Key Algorithm value.
		/// </summary>
		/// <returns>key algorithm value</returns>
		public int t()
		{
			if (keyAlgorithm == -1) {
				keyAlgorithm = provider.dg();
				if (keyAlgorithm == -1) {
					String algorithm = aj();
					if (algorithm == null)
						keyAlgorithm = 0;
					else if (algorithm.Equals(vl))
						keyAlgorithm = 1;
					else if (algorithm.Equals(vm))
						keyAlgorithm = 2;
					else
						keyAlgorithm = 255;
				}
			}
			return keyAlgorithm;
		}

		/// <summary>
		/// Returns the Certificate Key Algorithm Type.
		/// </summary>
		/// <returns>key type</returns>
		public String aj()
		{
			return ((null != certInfo) ? certInfo.c() : ibp41d4.hx);
		}

		public void e(String value)
		{
			if (!isNew)
				throw new LibraryException(202, "This property may not be set when a certificate is loaded.");
			if (null != certInfo)
				certInfo.f(value);
		}

		public int ab()
		{
			return (null != certInfo) ? certInfo.j() : 0;
		}

		public String o()
		{
			return ((null != certInfo) ? certInfo.h() : ibp41d4.hx);
		}

		public String g()
		{
			return ((null != certInfo) ? certInfo.l() : ibp41d4.hx);
		}

		/// <summary>
		/// The MD5 fingerprint of this certificate.
		/// </summary>
		/// <returns>MD5 fingerprint</returns>
		public String ai()
		{
			return Fingerprint("MD5");
		}

		/// <summary>
		/// The SHA-1 fingerprint of this certificate.
		/// </summary>
		/// <returns>SHA-1 fingerprint</returns>
		public String k()
		{
			return Fingerprint("SHA1");
		}

		private String Fingerprint(String hashName)
		{ 
			String result = "";
			if (provider != null) {
				byte[] hash = ibp41d4.b;
				try {
					byte[] data = z();
					if ((data != null) && data.Length > 0) {
						HashAlgorithm algorithm = HashAlgorithm.Create(hashName);
						hash = algorithm.ComputeHash(data);
					} else {
						return ibp41d4.hx;
					}
				}
				catch (System.Exception) {}

				result = TextUtil.b(TextUtil.a(8, hash, 0, hash.Length));
			}
			return result;
		}

		/// <summary>
		/// Returns the Certificate Key Usage extensions
		/// </summary>
		/// <returns>key usage extensions</returns>
		public String y()
		{ 
			int usage = p();
			String result = ibp41d4.hx;
			if (usage != 0) {
				for (int index=0; index<vj.Length; index++) {
					if ((usage & vj[index])==vj[index]) {
						if (result.Length > 0)
							result += ", ";
						result += vk[index];
					}
					usage &= ~vj[index];
				}
			}
			if (usage != 0) {
				if (result.Length > 0)
					result += ", ";
				result += "Other Purposes: " + TextUtil.b(usage, 4);
			} 
			return result;
		}

		/// <summary>
		/// Set the Certificate Key Usage extensions
		/// </summary>
		/// <param name="keyUsages">a comma-seperated list of key usage extensions</param>
		public void b(String keyUsages)
		{
			int usage = 0;

			if (!isNew)
				throw new LibraryException(202, "This property may not be set when a certificate is loaded.");

			String[] names = TextUtil.c(keyUsages, ",");
			foreach (String item in names)
			{
				String name = item.Trim();

				for (int index=0; index<vk.Length; index++)
				{
					if (TextUtil.b(name, vk[index])) {
						usage |= vj[index];
					}
				}
			}
			a(usage);
		}

		/// <summary>
		/// Returns the Certificate Key Usage extension value.
		/// </summary>
		/// <returns>Key Usage bit settings</returns>
		public int p()
		{
			byte[] value = f(Oids.KeyUsage);
			if (value != null && value.Length > 0)
			{
				ibp41ff bits = new ibp41ff();
				bits.a(value);

				int usage = TextUtil.e(bits.a, 0, bits.a.Length);
				return (usage & 0xff);
			}
			else
			{
				return 0;
			}
		}

		/// <summary>
		/// Set the Certificate Key Usage extension value.
		/// </summary>
		/// <param name="keyUsage">Key Usage bit settings</param>
		public void a(int keyUsage)
		{
			if (!isNew)
				throw new LibraryException(202, "This property may not be set when a certificate is loaded.");

			if (keyUsage > 0)
			{
				ibp41ff bits = new ibp41ff();
				bits.a = TextUtil.a(keyUsage, 2);

				a(Oids.KeyUsage, bits.a());
			}
			else
			{
				if (extensions == null)
					ag();

				if (extensions != null) {
					for(int index=0; index < extensions.c(); ++index) {
						ibp41ew extension = (ibp41ew)extensions.b(index);
						if (Oids.KeyUsage.Equals(extension.b())) {
							extensions.a(index);
							break;
						}
					}
				}
			}
		}

		/// <summary>
		/// The public key algorithm of this certificate.
		/// </summary>
		/// <returns>public key algorithm</returns>
		public String l()
		{
			return ((null != certInfo) ? certInfo.f() : ibp41d4.hx);
		}
		
		/// <summary>
		/// The private key.
		/// </summary>
		public ibp41j6 e()
		{
			return provider.da(certInfo.g(), keyPassword);
		}

		/// <summary>
		/// The public key.
		/// </summary>
		public ibp41lg b()
		{
			return provider.db(subject, encoded);
		}

		/// <summary>
		/// The native certificate handle.
		/// </summary>
		public nint h()
		{
			return provider == null ? IntPtr.Zero : provider.dj();
		}

		/// <summary>
		/// See .NET documentation for ICloneable.
		/// </summary>
		public object Clone()
		{
			return MemberwiseClone();
		}
    }
	
	internal class ibp41y
	{
		public static byte[] a(byte[] data, byte[] key, byte[] iv, int keySize)
		{
			RC2CryptoServiceProvider rc2 = new RC2CryptoServiceProvider();
			rc2.KeySize = keySize;
			rc2.Padding = PaddingMode.PKCS7;
			ICryptoTransform decryptor = rc2.CreateDecryptor(key, iv);
			return decryptor.TransformFinalBlock(data, 0, data.Length);
		}

	}

	internal class ibp41ll
	{
		public static byte[] a(byte[] data, byte[] key)
		{
			throw new Exception("RC4 is not supported unless UseCryptoAPI is true.");
		}
	}
	internal class ibp41fc:ibp41g0, IItemStore
{
	protected IntPtr vy = IntPtr.Zero;
	private bool isPfxStore = false;

	private IntPtr certContext = IntPtr.Zero;

	protected internal String wb = ibp41d4.hx;
	protected internal String wc = ibp41d4.hx;

	private int storeType = 0;
	private byte[] store = ibp41d4.b;
	private String storePassword = ibp41d4.hx;
	private nsoftware.core.j2cs.ibp41d certificates = new nsoftware.core.j2cs.ibp41d();

	public ibp41fc() : base(new object())
	{
		
	}

	public override void c7(bool disposing)
	{
		if (disposing)
			this.a();
		base.c7(disposing);
	}

	public nint dj()
	{
		return certContext;
	}

	public void dk(nint handle) 
	{
		if (certContext != IntPtr.Zero) {
			nsoftware.Sys.Internal.Public.ibp41i.a(certContext);
		}
        
		if (handle != IntPtr.Zero) {
			handle = nsoftware.Sys.Internal.Public.ibp41i.c(handle);
		}

		certContext = handle;
	}

	public int dg()
	{
		if (certContext != IntPtr.Zero)
			return -1;
		else
			return 0;
	}

	public ibp41km[] dh(String certificateId)
	{
		nsoftware.core.j2cs.ibp41d chain = new nsoftware.core.j2cs.ibp41d();
		System.Collections.ArrayList subjects = null;

		try
		{
			subjects = nsoftware.Sys.Internal.Public.ibp41l.p(certContext);
		}
		catch (nsoftware.Sys.Internal.Public.ibp41f ex)
		{
			throw new LibraryException(ex, 274, ex.Message);
		}

		for (int index = 0; index < subjects.Count; index++)
			chain.Add(new ibp41km(storeType, store, storePassword, (String)subjects[index]));

		return (ibp41km[])chain.ToArray(typeof(ibp41km));
	}

	public void c8(int storeType, byte[] store, String storePassword)
	{
		a(storeType, store, storePassword, false);
	}

	internal void a(int storeType, byte[] store, String storePassword, bool readOnly)
	{
		this.a();

		if (storeType == 4 || storeType == 5)
		{
			String message = "Functionality not available: cannot open certificate store type \"" + storeType + "\" in Windows.";
			throw new LibraryException(702, message);
		}

		if (store != null)
		{
			if (storeType == 0 || storeType == 1)
			{
				int flags = 0;

				if (storeType == 0) {
					flags |= 0x10000;
				} else {
					flags |= 0x20000;
				}

				if (readOnly)
					flags |= 0x8000;

				flags |= 0x4000;

				vy = ibp41df.a(flags, TextUtil.b(store));
			}
			else if (storeType == 2 || storeType == 3)
			{
				System.OperatingSystem os = System.Environment.OSVersion;
				if (os.Platform == System.PlatformID.WinCE && os.Version.Major < 5)
				{
					String message = "Functionality not available: PFX stores are not supported on Windows CE before version 5.0.";
					throw new LibraryException(702, message);
				}

				byte[] data = store;
				if (storeType == 2)
				{
					data = ibp41g0.a(TextUtil.b(store));
				}

				if (!TextUtil.c(data))
					data = TextUtil.b(1, data);

				try
				{
					vy = nsoftware.Sys.Internal.Public.ibp41l.a(data, storePassword);
				}
				catch (nsoftware.Sys.Internal.Public.ibp41f ex)
				{
					throw new LibraryException(ex, 271, ex.Message);
				}
				isPfxStore = true;
			}
		}

		this.storeType = storeType;
		this.store = store;
		this.storePassword = storePassword;
	}

	/// <summary>
	/// Return the certificate matching criteria.
	/// </summary>
	public RecordData c9(String subject, byte[] encoded)
	{
		return CreateInfo(this.a(subject, encoded));
	}

	/// <summary>
	/// Return the certificate matching criteria.
	/// </summary>
	public nint a(String subject, byte[] encoded)
	{
		try
		{
			if (encoded != null && encoded.Length > 0)
			{
				encoded = ibp41g0.c(encoded);
			}
			return nsoftware.Sys.Internal.Public.ibp41l.a(vy, subject, encoded);
		}
		catch (nsoftware.Sys.Internal.Public.ibp41f ex)
		{
			throw new LibraryException(ex, 272, ex.Message);
		}
	}

	private RecordData CreateInfo(IntPtr context)
	{
		// Store the cert pointer
		certContext = context;

		RecordData info = new RecordData();

		if (context == IntPtr.Zero)
			return info;

		// Now we've got a valid certificate, set the attributes
		info.a(nsoftware.Sys.Internal.Public.ibp41l.o(context));
		info.e(nsoftware.Sys.Internal.Public.ibp41l.n(context));
		info.a(nsoftware.Sys.Internal.Public.ibp41l.m(context));
		info.a(this.Extensions(context));
		info.i(nsoftware.Sys.Internal.Public.ibp41l.i(context));
		info.f(nsoftware.Sys.Internal.Public.ibp41l.f(context));
		info.a(nsoftware.Sys.Internal.Public.ibp41l.g(context));
		info.c(nsoftware.Sys.Internal.Public.ibp41l.d(context));
		info.h(nsoftware.Sys.Internal.Public.ibp41l.e(context));
		info.b(nsoftware.Sys.Internal.Public.ibp41l.c(context));
		info.g(nsoftware.Sys.Internal.Public.ibp41l.a(context));

		return info;
	}

	private int KeyAlgorithm(IntPtr context)
	{
		int algorithm = dg();
		if (algorithm == -1)
		{
			String name = nsoftware.Sys.Internal.Public.ibp41l.f(context);
			if (name == null)
			{
				algorithm = 0;
			}
			else if (name.Equals(ibp41km.vl))
			{
				algorithm = 1; // AB_RSA
			}
			else if (name.Equals(ibp41km.vm))
			{
				algorithm = 2; // AB_DSA
			}
			else
			{
				algorithm = 255; // AB_UNSUPPORTED
			}
		}
		return algorithm;
	}

	private byte[] PublicKeyBytes(IntPtr context)
	{
		byte[] result = ibp41d4.b;
		ibp41lg key = this.PublicKey(context);
		if (key != null)
		{
			result = key.c2();
		}
		return result;
	}

	private ibp41lg PublicKey(IntPtr context)
	{
		ibp41lg key = null;

		if (context != IntPtr.Zero)
		{
			nsoftware.Sys.Internal.Public.ibp41w keyInfo = nsoftware.Sys.Internal.Public.ibp41l.b(context);
			int algorithm = KeyAlgorithm(context);
			byte[] keyData = nsoftware.Sys.Internal.Public.ibp41l.a(keyInfo);

			if (algorithm == 1)
			{
				key = new ibp41in(keyData, "").a();
			}
			else if (algorithm == 2)
			{
				ibp41de reader = new ibp41de(keyData);
				ibp41fs publicValue = new ibp41fs(1, reader.c());

				byte[] parameters = nsoftware.Sys.Internal.Public.ibp41l.b(keyInfo);
				reader = new ibp41de(parameters);
				reader.q();
				ibp41fs prime = new ibp41fs(1, reader.c());
				ibp41fs subprime = new ibp41fs(1, reader.c());
				ibp41fs generator = new ibp41fs(1, reader.c());

				ibp41b8 keySpec = new ibp41ej(publicValue, prime, subprime, generator);
				ibp41jl factory = ibp41jl.a("DSA");
				key = factory.c(keySpec);
			}
		}
		return key;
	}

	// Returns the public key
	public String dc(String subject, byte[] encoded)
	{
		IntPtr context = this.a(subject, encoded);
		byte[] key = this.PublicKeyBytes(context);
		int algorithm = KeyAlgorithm(context);
		if (algorithm == 1)
		{
			key = TextUtil.c(key, "RSA PUBLIC KEY");
		}
		else if (algorithm == 2)
		{
			key = TextUtil.c(key, "DSA PUBLIC KEY");
		}
		return TextUtil.b(key);
	}

	// gets the list of extensions for a specified certificate pointer
	private nsoftware.core.j2cs.ibp41d Extensions(IntPtr context)
	{
		nsoftware.core.j2cs.ibp41d result = new nsoftware.core.j2cs.ibp41d();
		IntPtr extension = IntPtr.Zero;
		int count = nsoftware.Sys.Internal.Public.ibp41l.l(context);

		for (int index = 0; index < count; index++)
		{
			extension = nsoftware.Sys.Internal.Public.ibp41l.a(context, extension);

			String oid = nsoftware.Sys.Internal.Public.ibp41l.k(extension);
			byte[] value = nsoftware.Sys.Internal.Public.ibp41l.j(extension);

			result.Add(new ibp41ew(oid, value));
		}

		return result;
	}

	// Retrieve the private key information
	public String dd(String certificateId, String password)
	{
		byte[] result = ibp41d4.b;
		ibp41j6 key = this.da(certificateId, password);
		if (key != null)
		{
			result = key.c2();
		}
		int algorithm = KeyAlgorithm(certContext);
		if (algorithm == 1)
		{
			result = TextUtil.c(result, "RSA PRIVATE KEY");
		}
		else if (algorithm == 2)
		{
			result = TextUtil.c(result, "DSA PRIVATE KEY");
		}
		return TextUtil.b(result);
	}

	// Retrieves the private key
	public ibp41j6 da(String certificateId, String password)
	{
		ibp41j6 privateKey = null;

		// Only when a certificate is loaded
		if (certContext != IntPtr.Zero)
		{
			IntPtr keyHandle = IntPtr.Zero;
			bool callerFree = false;
			IntPtr cryptProvider = IntPtr.Zero;
			int keySpec = 0;
			int blobLength = 0;

			int algorithm = KeyAlgorithm(certContext);

			try
			{
				if (!nsoftware.Sys.Internal.Public.ibp41i.a(certContext, 1, ref cryptProvider, ref keySpec, ref callerFree))
					throw new ibp41li(nsoftware.Sys.Internal.Public.ibp41t.a(), nsoftware.Sys.Internal.Public.ibp41t.b());

				if (!nsoftware.Sys.Internal.Public.ibp41i.amz(cryptProvider, keySpec, ref keyHandle))
					throw new ibp41li(nsoftware.Sys.Internal.Public.ibp41t.a(), nsoftware.Sys.Internal.Public.ibp41t.b());

				if (!nsoftware.Sys.Internal.Public.ibp41i.ana(keyHandle, IntPtr.Zero, 7, 0, null, ref blobLength) && blobLength == 0)
					throw new ibp41li(nsoftware.Sys.Internal.Public.ibp41t.a(), nsoftware.Sys.Internal.Public.ibp41t.b());

				byte[] blob = new byte[blobLength];

				if (!nsoftware.Sys.Internal.Public.ibp41i.ana(keyHandle, IntPtr.Zero, 7, 0, blob, ref blobLength))
					throw new ibp41li(nsoftware.Sys.Internal.Public.ibp41t.a(), nsoftware.Sys.Internal.Public.ibp41t.b());

				// Decode private key information
				ibp41b8 keyParams = null;
				ibp41jl factory = null;
				String magic = TextUtil.d(blob, 8, 4);
				int bitLength = System.BitConverter.ToInt32(blob, 12);

				int byteLength = bitLength/8;

				if (algorithm == 1 /* AB_RSA */)
				{
                    if (magic != "RSA2")
                    {
                        String message = "The certificate could not be decoded: corrupt RSA key blob.";
                        throw new LibraryException(280, message);
                    }
                    
					int half = byteLength / 2;
					ibp41fs publicExponent = new ibp41fs(1, ReverseCopy(blob, 16, 4));
					ibp41fs modulus = new ibp41fs(1, ReverseCopy(blob, 20, half*2));
					ibp41fs prime1 = new ibp41fs(1, ReverseCopy(blob, 20 + half*2, half));
					ibp41fs prime2 = new ibp41fs(1, ReverseCopy(blob, 20 + half*3, half));
					ibp41fs exponent1 = new ibp41fs(1, ReverseCopy(blob, 20 + half*4, half));
					ibp41fs exponent2 = new ibp41fs(1, ReverseCopy(blob, 20 + half*5, half));
					ibp41fs coefficient = new ibp41fs(1, ReverseCopy(blob, 20 + half*6, half));
					ibp41fs privateExponent = new ibp41fs(1, ReverseCopy(blob, 20 + half*7, half*2));
					keyParams = new ibp41fl(modulus, publicExponent, privateExponent, prime1, prime2, exponent1, exponent2, coefficient);
					factory = ibp41jl.a("RSA");
				}
				else if (algorithm == 2 /* AB_DSA */)
				{
                    if (magic != "DSS2")
					{
						String message = "The certificate could not be decoded: corrupt DSA key blob.";
						throw new LibraryException(280, message);
					}

					ibp41fs prime = new ibp41fs(1, ReverseCopy(blob, 16, bitLength/8));
					ibp41fs subprime = new ibp41fs(1, ReverseCopy(blob, 16 + byteLength, 20));
					ibp41fs generator = new ibp41fs(1, ReverseCopy(blob, 36 + byteLength, byteLength));
					ibp41fs privateValue = new ibp41fs(1, ReverseCopy(blob, 36 + byteLength*2, 20));
					keyParams = new ibp41dz(privateValue, prime, subprime, generator);
					factory = ibp41jl.a("DSA");
				}

				if (factory != null)
				{
					privateKey = factory.d(keyParams);
				}
			}
			finally
			{
				if (keyHandle != IntPtr.Zero)
				{
					nsoftware.Sys.Internal.Public.ibp41i.amw(keyHandle);
				}
			}

		}
		return privateKey;
	}

	private byte[] ReverseCopy(byte[] data, int offset, int length)
	{
		byte[] result = TextUtil.h(data, offset, length);

		Array.Reverse(result);
		return result;
	}

	public bool de(String certificateId)
	{
		if (certContext == IntPtr.Zero)
			return false;
		int size = 0;
		nsoftware.Sys.Internal.Public.ibp41i.a(certContext, 6, IntPtr.Zero, ref size);
		return size > 0;
	}

	public String df(String certificateId)
	{
		return nsoftware.Sys.Internal.Public.ibp41l.h(certContext);
	}

	internal IntPtr a(int encodingType, int findType, System.IntPtr previous)
	{
		if (vy == IntPtr.Zero) {
			return (previous == certContext) ? IntPtr.Zero : certContext;
		} else {
			return nsoftware.Sys.Internal.Public.ibp41i.a(vy, encodingType, 0, findType, IntPtr.Zero, previous);
		}
	}

	public ibp41km[] di()
	{
		String message = "Functionality not available";
		throw new LibraryException(702, message);
	}

	protected internal void a() 
	{
		if (certContext != IntPtr.Zero)
			nsoftware.Sys.Internal.Public.ibp41i.a(certContext);
		if (isPfxStore)
			nsoftware.Sys.Internal.Public.ibp41l.q(vy);
		if (vy != IntPtr.Zero)
			nsoftware.Sys.Internal.Public.ibp41i.a(vy, 0);
		vy = IntPtr.Zero;
		isPfxStore = false;
		certContext = IntPtr.Zero;
		wc = ibp41d4.hx;
	}
		
	public ibp41lg db(String subject, byte[] encoded)
	{
		return this.PublicKey(certContext);
	}
}
	internal abstract class ibp41hv
	{
		public ibp41j6 b()
		{
			return wd;
		}

		public ibp41lg a()
		{
			return we;
		}

		public int c()
		{
			return wf;
		}

		protected internal static ibp41jl a(String algorithm, String provider)
		{
			if (provider != null && provider.Length > 0)
				return ibp41jl.a(algorithm, provider);
			else
				return ibp41jl.a(algorithm);
		}

		protected internal ibp41j6 wd = null;
		protected internal ibp41lg we = null;
		protected internal int wf = 0;
	}
}
