/*
 * Dotted identifier strings that the parsers compare with String.Equals, so a match needs exactly
 * the same text. The fields are static but not readonly, so assigning one changes what every
 * comparison in the process sees.
 */
using System;

namespace nsoftware.core 
{
internal class Oids {
	/// <summary>
	/// Key and signature algorithm identifiers. Pkcs12CertStore compares a decoded key's algorithm
	/// with RsaEncryption and Dsa to choose the key type and its label.
	/// </summary>
	public static String Dsa = "1.2.840.10040.4.1";
	public static String DsaWithSha1 = "1.2.840.10040.4.3";
	public static String RsaEncryption = "1.2.840.113549.1.1.1";
	public static String Md2WithRsa = "1.2.840.113549.1.1.2";
	public static String Md5WithRsa = "1.2.840.113549.1.1.4";
	public static String Sha1WithRsa = "1.2.840.113549.1.1.5";
	/// <summary>
	/// Content type identifiers for content info wrappers.
	/// </summary>
	public static String Pkcs7Data = "1.2.840.113549.1.7.1";
	public static String Pkcs7EnvelopedData = "1.2.840.113549.1.7.3";
	public static String Pkcs7SignedData = "1.2.840.113549.1.7.2";
	public static String Pkcs7EncryptedData = "1.2.840.113549.1.7.6";
	/// <summary>
	/// Attribute identifiers. GetBagAttribute turns only LocalKeyId and FriendlyName into strings,
	/// and X509CertificateType selects which certificate bags are loaded.
	/// </summary>
	public static String UnstructuredName = "1.2.840.113549.1.9.2";
	public static String ContentType = "1.2.840.113549.1.9.3";
	public static String MessageDigest = "1.2.840.113549.1.9.4";
	public static String SigningTime = "1.2.840.113549.1.9.5";
	public static String UnstructuredAddress = "1.2.840.113549.1.9.8";
	public static String CompressedData = "1.2.840.113549.1.9.16.1.9";
	public static String ZlibCompress = "1.2.840.113549.1.9.16.3.8";
	public static String FriendlyName = "1.2.840.113549.1.9.20";
	public static String LocalKeyId = "1.2.840.113549.1.9.21";
	public static String X509CertificateType = "1.2.840.113549.1.9.22.1";
	/// <summary>
	/// The six password-based identifiers that DecryptPbe maps to key sizes: 128 or 40 bits for the
	/// RC4 and RC2 variants, 192 bits for three-key triple DES and 128 bits for two-key triple DES.
	/// </summary>
	public static String PbeWithSha1And128BitRc4 = "1.2.840.113549.1.12.1.1";
	public static String PbeWithSha1And40BitRc4 = "1.2.840.113549.1.12.1.2";
	public static String PbeWithSha1And3KeyTripleDes = "1.2.840.113549.1.12.1.3";
	public static String PbeWithSha1And2KeyTripleDes = "1.2.840.113549.1.12.1.4";
	public static String PbeWithSha1And128BitRc2 = "1.2.840.113549.1.12.1.5";
	public static String PbeWithSha1And40BitRc2 = "1.2.840.113549.1.12.1.6";
	/// <summary>
	/// Bag type identifiers.
	/// </summary>
	public static String KeyBag = "1.2.840.113549.1.12.10.1.1";
	public static String ShroudedKeyBag = "1.2.840.113549.1.12.10.1.2";
	public static String CertBag = "1.2.840.113549.1.12.10.1.3";
	/// <summary>
	/// Digest and cipher identifiers.
	/// </summary>
	public static String Md5 = "1.2.840.113549.2.5";
	public static String Rc2Cbc = "1.2.840.113549.3.2";
	public static String Rc4 = "1.2.840.113549.3.4";
	public static String DesEde3Cbc = "1.2.840.113549.3.7";
	public static String CspName = "1.3.6.1.4.1.311.17.1";
	public static String DesCbc = "1.3.14.3.2.7";
	public static String Sha1 = "1.3.14.3.2.26";
	public static String Sha1WithRsaSignature = "1.3.14.3.2.29";
	public static String Aes = "2.16.840.1.101.3.4.1";
	public static String Aes128Cbc = "2.16.840.1.101.3.4.1.2";
	public static String Aes192Cbc = "2.16.840.1.101.3.4.1.22";
	public static String Aes256Cbc = "2.16.840.1.101.3.4.1.42";
	/// <summary>
	/// Name attribute identifiers. The last three of these sit under other arcs than the 2.5.4
	/// group.
	/// </summary>
	public static String CommonName = "2.5.4.3";
	public static String SerialNumber = "2.5.4.5";
	public static String Country = "2.5.4.6";
	public static String Locality = "2.5.4.7";
	public static String State = "2.5.4.8";
	public static String Street = "2.5.4.9";
	public static String Organization = "2.5.4.10";
	public static String OrganizationalUnit = "2.5.4.11";
	public static String Title = "2.5.4.12";
	public static String PostalCode = "2.5.4.17";
	public static String UserId = "0.9.2342.19200300.100.1.1";
	public static String Mail = "0.9.2342.19200300.100.1.3";
	public static String EmailAddress = "1.2.840.113549.1.9.1";
	public static String DomainComponent = "0.9.2342.19200300.100.1.25";
	/// <summary>
	/// Certificate extension identifiers under 2.5.29.
	/// </summary>
	public static String KeyUsage = "2.5.29.15";
	public static String SubjectAltName = "2.5.29.17";
	public static String BasicConstraints = "2.5.29.19";
	public static String AuthorityKeyIdentifier = "2.5.29.35";
	public static String ExtendedKeyUsage = "2.5.29.37";
}
}
