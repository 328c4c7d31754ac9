/*
 * Static helpers used when loading certificates and keys. They provide regular expressions for PEM
 * armor, armor header lines and OpenSSH key lines; a map from distinguished-name OIDs to short
 * symbols; whole-file reading; armor stripping; native certificate parsing; and decryption of
 * 3DES-CBC protected data. parseClientCert runs its input through stripPemArmor, which hands group
 * 9 of HEADER_RE to readB64, before the native parse returns a handle. Failures surface as
 * LibraryException with codes 280, 303, 305 or 271.
 */
using ibp41o = nsoftware.core.RegexMatcher;
namespace nsoftware.core{using System;using System.IO;using System.Collections;using System.Security.Cryptography;

/** Certificate and cipher utilities */
internal class ibp41g0 : ibp41d4 {
	// Bottom 8 bits of the flags
	public static int[] KEY_USAGE_BITS = new int[] {
			1 << 7,
			1 << 6,
			1 << 5,
			1 << 4,
			1 << 3,
			1 << 2,
			1 << 1,
			1 << 0
	};

	/// <summary>
	/// Label i describes bit 1 &lt;&lt; (7 - i), the same index in KEY_USAGE_BITS.
	/// </summary>
	public static string[] KEY_USAGE_STRINGS = new string[] {
		"Digital Signatures",
		"Key Authentication",
		"Key Encryption",
		"Data Encryption",
		"Key Agreement",
		"Certificate Signing",
		"Key Signing",
		"Encryption Only",
		};
	public static string EOL_RE = "(?:\\r\\n|\\r|\\n)";
	public static string LWSP_RE = "[ \\t]";
	public static string BASE64_RE = "[a-zA-Z0-9+/]+={0,2}";

	/// <summary>
	/// Groups used by callers: 2 is the run of four or five dashes, 3 the label (a PRIVATE or
	/// PUBLIC KEY phrase, or CERTIFICATE), 8 the colon-separated header lines, and 9 the base64
	/// body. The END line must repeat the same dashes and label through the back references.
	/// </summary>
	public static string HEADER_RE =
		"((-{4,5})" + LWSP_RE + "?BEGIN ((((.+) (PRIVATE|PUBLIC)) KEY)|CERTIFICATE)" + LWSP_RE + "?\\2)" + EOL_RE +
		"*((?:.*:(?:" + LWSP_RE + "(?:[^\\\\\\r\\n]*(?:\\\\" + EOL_RE + "?)?)*)?" + EOL_RE + ")*)" + EOL_RE +
		"*((?:" + BASE64_RE + EOL_RE + "?)+)" + EOL_RE +
		"*(\\2" + LWSP_RE + "?END \\3" + LWSP_RE + "?\\2)" + EOL_RE + "*";

	/// <summary>
	/// Group 1 is the header name and group 2 its value, which may continue over lines ending in a
	/// backslash.
	/// </summary>
	public static string HEADER_LINE_RE =
		"(.*):(?:" + LWSP_RE + "((?:[^\\\\\\r\\n]*(?:\\\\" + EOL_RE + ")*)))?" + EOL_RE;

	/// <summary>
	/// Group 1 is the key type, group 2 the base64 blob, and group 3 the optional trailing text.
	/// </summary>
	public static string OPENSSH_CERTIFIER_RE =
			"ssh-(rsa|dss|dsa) (" + BASE64_RE + ")(?: (.*))?";

	// Mapping of OIDs to X500Symbols
	protected internal static Hashtable DN_X500_STYLE = new Hashtable();
	/// <summary>
	/// Fills the OID-to-symbol table once, before the class is first used.
	/// </summary>
	static ibp41g0() {
		SystemHelper.a(DN_X500_STYLE, Oids.EmailAddress, "E");
		SystemHelper.a(DN_X500_STYLE, Oids.CommonName, "CN");
		SystemHelper.a(DN_X500_STYLE, Oids.Country, "C");
		SystemHelper.a(DN_X500_STYLE, Oids.Locality, "L");
		SystemHelper.a(DN_X500_STYLE, Oids.State, "S");
		SystemHelper.a(DN_X500_STYLE, Oids.Street, "STREET");
		SystemHelper.a(DN_X500_STYLE, Oids.Organization, "O");
		SystemHelper.a(DN_X500_STYLE, Oids.OrganizationalUnit, "OU");
		SystemHelper.a(DN_X500_STYLE, Oids.Title, "T");
		SystemHelper.a(DN_X500_STYLE, Oids.PostalCode, "PostalCode");
	}
	public static string oidToOpenSSLSymbol(string oid) {
		return (string)SystemHelper.a(DN_X500_STYLE, oid);
	}
	/// <summary>
	/// Sizes the buffer from the file's length, then reads until the buffer is full or a read
	/// returns nothing. Opening errors give 303; read errors and a short file give 305. After a
	/// successful open the stream is always closed, and close errors are ignored.
	/// </summary>
	public static byte[] readFile(string filename) {
		nsoftware.core.j2cs.ibp41e fis = null;
		try {
			fis = new nsoftware.core.j2cs.ibp41e(filename);
		} catch (System.IO.IOException) {
			string str = "Could not open file (" + filename + ").";
			throw new LibraryException(303, str);
		}
		nsoftware.core.j2cs.ibp41f file = new nsoftware.core.j2cs.ibp41f(filename);
		byte[] ret = new byte[(int)(file.c())];
		int read = 0;
		int offset = 0;
		try {
			while ((read = fis.cb(ret, offset, ret.Length - offset)) > 0 && offset < ret.Length) offset += read;
		} catch (System.IO.IOException) {
			throw new LibraryException(305, "Could not read file contents (" + filename + ").");
		} finally {
			try {
				fis.cl();
			} catch (System.IO.IOException) { }
		}
		if (offset < ret.Length) {
			string str = "Could not read file contents: reached unexpected EOF (" + filename + ").";
			throw new LibraryException(305, str);
		}
		return ret;
	}

	/// <summary>
	/// Input the pattern does not match, such as DER bytes, is returned as given.
	/// </summary>
	protected internal static byte[] stripPemArmor(byte[] b) {
			ibp41o m = new ibp41o(HEADER_RE, 4);
			if (m.a(TextUtil.a(b))) {
				b = readB64(TextUtil.e(m.a(9)));
			}
			return b;
	}
	/// <summary>
	/// Empty input and a zero native handle both give 280; the latter carries the native error
	/// text.
	/// </summary>
	protected internal static IntPtr parseClientCert(byte[] data) {
		string str;
		if (data == null || data.Length == 0) {
			str = "The certificate could not be decoded: certificate data is empty.";
			throw new LibraryException(280, str);
		}
		data = stripPemArmor(data);
		IntPtr tmp_h = nsoftware.Sys.Internal.Public.ibp41i.a(65537, data, data.Length);
		if (tmp_h == IntPtr.Zero) {
			str = "The certificate could not be decoded: " + nsoftware.Sys.Internal.Public.ibp41v.b();
			throw new LibraryException(280, str);
		}
		return tmp_h;
	}
	public static byte[] readB64(byte[] bytes) {
		// Bytes that TextUtil.c accepts are returned unchanged; any others are replaced by
		// TextUtil.b(1, bytes).
		if (!TextUtil.c(bytes)) {
			bytes = TextUtil.b(1, bytes);
		}
		return bytes;
	}

	/// <summary>
	/// A null cipher, or one that TextUtil.b matches with "none", returns the data unchanged. Only
	/// DES-EDE3-CBC, also named 3des-cbc, is accepted. Its 24-byte key array is passed to ibp41a6,
	/// after ibp41a6 has been given the password and iv, and is then used as the key. zeroIv makes
	/// the decryptor use a new 8-byte IV array instead of iv. Padding is off, so the data must be a
	/// whole number of 8-byte blocks. Any decryption failure is reported as 271.
	/// </summary>
	public static byte[] decryptCert(byte[] cipherText, string password, string cipher, byte[] iv, bool zeroIv) {
		if (cipher != null && !(TextUtil.b(cipher, "none"))) {
			SymmetricAlgorithm ee = null;
			byte[] bytes = null, srin = null;
			if (cipher.Equals("DES-EDE3-CBC") || cipher.Equals("3des-cbc")) {
				bytes = new byte[24];
				if (zeroIv) srin = new byte[8];
				ee = new ibp41da(); 		// DES-EDE3-CBC
				CryptoHelper.a(ee, CipherMode.CBC);
			} else {
				string str = "Cannot open certificate store: unknown algorithm identifer \"" + cipher + "\".";
				throw new LibraryException(271, str);
			}
			CryptoHelper.a(ee, PaddingMode.None);
			try {
				ibp41a6 ma = new ibp41a6();
				ma.b(password);
				ma.a(iv);
				ma.a(0, bytes, (byte[])null, zeroIv);
				ICryptoTransform ct = ee.CreateDecryptor(bytes, zeroIv ? srin : iv);
				cipherText = ct.TransformFinalBlock(cipherText, 0, cipherText.Length);
			} catch (System.Exception e) {
				string str = "Cannot open certificate store: could not decrypt data (" + LibraryException.c(e) + ").";
				throw new LibraryException(271, str);
			}
		}
		return cipherText;
	}

	protected internal ibp41g0(object obj) :
		base(obj)
	{ }

	/** Looks for a comma separated name in the string, in the given or in reversed order. */
	public static bool containsInEitherOrder(string chars, string mString) {
		if (mString.IndexOf(chars) >= 0) {
			return true;
		} else {
			// The reversed form rebuilds the name from its ", " separated parts in the opposite
			// order, so "CN=a, O=b" becomes "O=b, CN=a".
			string[] abterms = TextUtil.a(chars, ", ", true);
			chars = "";
			for (int j = 0; j < abterms.Length; j++) {
				string temp = abterms[j];
				chars = (chars.Length > 0 ? (temp + ", ") : temp) + chars;
			}
			return (mString.IndexOf(chars) >= 0);
		}
	}

	// Names the certificate stores use.
	public static string f = HEADER_RE;
	public static string g = HEADER_LINE_RE;
	public static string h = OPENSSH_CERTIFIER_RE;
	public static byte[] a(string filename) { return readFile(filename); }
	public static byte[] a(byte[] bytes) { return readB64(bytes); }
	public static byte[] c(byte[] b) { return stripPemArmor(b); }
	public static IntPtr b(byte[] data) { return parseClientCert(data); }
	public static string b(string oid) { return oidToOpenSSLSymbol(oid); }
	public static byte[] a(byte[] cipherText, string password, string cipher, byte[] iv, bool zeroIv) { return decryptCert(cipherText, password, cipher, iv, zeroIv); }
}
}
