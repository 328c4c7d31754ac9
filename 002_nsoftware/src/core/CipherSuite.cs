using System;
using System.Security.Cryptography;
using nsoftware.IBizPay;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.core
{
internal class CipherSuite
{
  private string name;
  private int code;
  private int keyExchange;
  private int macAlgorithm;
  private string cipherName;
  private int keySize;
  private HMAC hmac;
  private byte[] macSecret;
  private SymmetricAlgorithm cipher;
  private ICryptoTransform encryptor;
  private ICryptoTransform decryptor;
  private static System.Collections.Hashtable suitesByCode = new System.Collections.Hashtable
(      );
  private static ibp41d suiteList = new ibp41d();
  public CipherSuite(string name, int code, int keyExchange, int macAlgorithm, string cipherName, int keyBits) : 
         this(name, code, keyExchange, macAlgorithm, cipherName, keyBits, true)
  {
  }
  
  public CipherSuite(string name, int code, int keyExchange, int macAlgorithm, string cipherName, int 
keyBits, bool register)
  {
    this.name = name;
    this.code = code;
    this.keyExchange = keyExchange;
    this.macAlgorithm = macAlgorithm;
    this.cipherName = cipherName;
    keySize = keyBits / 8;
    if (register)
    {
      SystemHelper.a(suitesByCode, code, this);
      if ((code & 0x00ff0000) == 0)
        suiteList.Add(this);
    }
  }
  
  public void Initialize()
  {
    if (cipherName.Equals("AES"))
    {
      cipher = SymmetricAlgorithm.Create();
    }
    else
    {
      cipher = SymmetricAlgorithm.Create(cipherName);
    }

    if (cipher == null)
    {
      throw new CryptographicException("Cipher Algorithm '" + cipherName + "' not " + 
"supported");
    }
    CryptoHelper.a(cipher, CipherMode.CBC);
    CryptoHelper.a(cipher, PaddingMode.None);
    hmac = CreateHmac();
  }
  
  public string GetCipherName()
  {
    return cipherName;
  }
  
  public int GetMacSize()
  {
    return CryptoHelper.b(hmac) / 8;
  }
  
  public int GetBlockSizeBits()
  {
    return cipher.BlockSize;
  }
  
  public int GetKeySize()
  {
    return keySize;
  }
  
  public int GetExpandedKeySize()
  {
    if (IsExport())
    {
      return cipherName.Equals("DES") ? 8 : 16;
    }
    else
      return GetKeySize();
  }
  
  public int GetBlockSize()
  {
    return GetBlockSizeBits() / 8;
  }
  
  public int GetKeyExchange()
  {
    return keyExchange;
  }
  
  public string GetKeyExchangeName()
  {
    switch (GetKeyExchange())
    {
  
      case 1:
      case 2:
        return "RSA";
      
      case 3:
      case 4:
        return "DH";
      
      case 5:
      case 6:
      case 7:
      case 8:
        return "DH Ephemeral";
      
      case 9:
      case 10:
        return "DH Anonymous";
      
      default:
        return null;
    }
  }
  
  public void SetCipherKeys(byte[] key, byte[] iv)
  {
    CryptoHelper.b(cipher, iv);
    CryptoHelper.a(cipher, key);
  }
  
  public void SetMacSecret(byte[] secret)
  {
    CryptoHelper.a(hmac, secret);
    macSecret = secret;
  }
  
  public byte[] GetMacSecret()
  {
    return macSecret;
  }
  
  public ICryptoTransform GetEncryptor()
  {
    if (encryptor == null)
      encryptor = cipher.CreateEncryptor();
    return encryptor;
  }
  
  public ICryptoTransform GetDecryptor()
  {
    if (decryptor == null)
      decryptor = cipher.CreateDecryptor();
    return decryptor;
  }
  
  public byte[] GetPad1()
  {
    if (macAlgorithm == 1)
      return Pad1Md5;
    else
      return Pad1Sha;
  }
  
  public byte[] GetPad2()
  {
    if (macAlgorithm == 1)
      return Pad2Md5;
    else
      return Pad2Sha;
  }
  
  public string GetMacAlgorithmName()
  {
    switch (macAlgorithm)
    {
  
      case 1:
        return "MD5";
      
      case 2:
        return "SHA1";
      
      case 3:
        return "SHA256";
      
      default:
        return null;
    }
  }
  
  public byte[] ComputeMac(byte[] data)
  {
    return hmac.ComputeHash(data);
  }
  
  public byte[] Encrypt(byte[] data)
  {
    ICryptoTransform transform = GetEncryptor();
    byte[] output = new byte[data.Length];
    int written = transform.TransformBlock(data, 0, data.Length, output, 0);
    return output;
  }
  
  public byte[] Decrypt(byte[] data)
  {
    ICryptoTransform transform = GetDecryptor();
    byte[] output = new byte[data.Length];
    int written = transform.TransformBlock(data, 0, data.Length, output, 0);
    return output;
  }
  
  public int GetCode()
  {
    return code;
  }
  
  public bool IsAnonymous()
  {
    return keyExchange == 9 || keyExchange == 10;
  }
  
  public bool UsesRsaCertificate()
  {
    return (keyExchange == 1 || keyExchange == 2 || keyExchange == 4 || keyExchange == 7) || keyExchange == 8;
  }
  
  public bool UsesDssCertificate()
  {
    return (keyExchange == 3 || keyExchange == 5) || keyExchange == 6;
  }
  
  public bool IsExport()
  {
    return (keyExchange == 2 || keyExchange == 8 || keyExchange == 6) || keyExchange == 10;
  }
  
  public bool IsListedIn(string list)
  {
    return list.IndexOf(ToString().ToUpper()) >= 0;
  }
  
  public static int[] GetCodes(string list)
  {
    ibp41d suites = suiteList;
    if (list.IndexOf("*") == -1)
    {
      string[] names = TextUtil.a(list, ";", true);
      suites = new ibp41d();
      for (int i = 0; i < names.Length; i++)
      {
        CipherSuite suite = FindByName(names[i]);
        if (suite != null)
        {
          suites.Add(suite);
        }
      }
    }
    int[] codes = new int[suites.c()];
    for (int i = 0; i < codes.Length; i++)
    {
      codes[i] = ((CipherSuite)suites.d(i)).code;
    }
    return codes;
  }
  
  public static CipherSuite FromCode(int code)
  {
    CipherSuite suite = (CipherSuite)SystemHelper.a(suitesByCode, code);
    if (suite != null)
      return suite.CreateInstance();
    return null;
  }
  
  public static CipherSuite Select(int[] codes, ibp41km certificate, string allowed, bool excludeAnonymous)
  {
    bool matchAll = allowed.IndexOf("*") >= 0;
    ibp41d candidates = new ibp41d();
    for (int i = 0; i < codes.Length; i++)
    {
      CipherSuite suite = (CipherSuite)SystemHelper.a(suitesByCode, codes[i]);
      if (suite == null || (!matchAll && !suite.IsListedIn(allowed)))
      {
        continue;
      }
      if (suite.IsAnonymous() && !excludeAnonymous)
      {
        candidates.Add(suite);
      }
      else if (certificate != null)
      {
        if (certificate.t() == 1 && suite.UsesRsaCertificate())
        {
          candidates.Add(suite);
        }
        else if (certificate.t() == 2 && suite.UsesDssCertificate())
        {
          candidates.Add(suite);
        }
      }
    }
    if (candidates.c() > 0)
      return (CipherSuite)candidates.d(0);
    return null;
  }
  
  public override string ToString()
  {
    return name;
  }
  
  public CipherSuite CreateInstance()
  {
    CipherSuite suite = new CipherSuite(name, code, keyExchange, macAlgorithm, cipherName, keySize * 8, false);
    suite.Initialize();
    return suite;
  }
  private HMAC CreateHmac()
  {
switch (macAlgorithm)
    {
    
      case 1:
        return new System.Security.Cryptography.HMACMD5();
      
      case 2:
        return new System.Security.Cryptography.HMACSHA1();
      
      default:
        return null;
    }
  }
  
  private static CipherSuite FindByName(string suiteName)
  {
    for (int i = 0; i < suiteList.c(); i++)
    {
      CipherSuite suite = (CipherSuite)suiteList.d(i);
      if (suiteName.Equals(suite.name))
        return suite;
    }
    return null;
  }
  public static byte[] Pad1Md5 = new byte[]{
0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 
0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 
0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36};
  public static byte[] Pad1Sha = new byte[]{
0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 
0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 
0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36, 0x36};
  public static byte[] Pad2Md5 = new byte[]{
0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 
0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 
0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c};
  public static byte[] Pad2Sha = new byte[]{
0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 
0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 
0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c, 0x5c};
  internal static CipherSuite RsaExportRc2Md5 = new CipherSuite
(      "TLS_RSA_EXPORT_WITH_RC2_CBC_40_MD5", 6, 2, 1, "RC2", 40);
  internal static CipherSuite RsaExportDes40Sha = new CipherSuite
(      "TLS_RSA_EXPORT_WITH_DES40_CBC_SHA", 8, 2, 2, "DES", 40);
  internal static CipherSuite DhAnonExportDes40Sha = new CipherSuite
(      "TLS_DH_anon_EXPORT_WITH_DES40_CBC_SHA", 25, 10, 2, "DES", 40);
  internal static CipherSuite DheDssExportDes40Sha = new CipherSuite
(      "TLS_DHE_DSS_EXPORT_WITH_DES40_CBC_SHA", 17, 6, 2, "DES", 40);
  internal static CipherSuite DheRsaExportDes40Sha = new CipherSuite
(      "TLS_DHE_RSA_EXPORT_WITH_DES40_CBC_SHA", 20, 8, 2, "DES", 40);
  internal static CipherSuite RsaDesSha = new CipherSuite
(      "TLS_RSA_WITH_DES_CBC_SHA", 9, 1, 2, "DES", 64);
  internal static CipherSuite Rsa3DesSha = new CipherSuite
(      "TLS_RSA_WITH_3DES_EDE_CBC_SHA", 10, 1, 2, "3DES", 192);
  internal static CipherSuite RsaAes128Sha = new CipherSuite
(      "TLS_RSA_WITH_AES_128_CBC_SHA", 47, 1, 2, "AES", 128);
  internal static CipherSuite RsaAes256Sha = new CipherSuite
(      "TLS_RSA_WITH_AES_256_CBC_SHA", 53, 1, 2, "AES", 256);
  internal static CipherSuite DheRsaDesSha = new CipherSuite
(      "TLS_DHE_RSA_WITH_DES_CBC_SHA", 21, 7, 2, "DES", 64);
  internal static CipherSuite DheRsa3DesSha = new CipherSuite
(      "TLS_DHE_RSA_WITH_3DES_EDE_CBC_SHA", 22, 7, 2, "3DES", 192);
  internal static CipherSuite DheRsaAes128Sha = new CipherSuite
(      "TLS_DHE_RSA_WITH_AES_128_CBC_SHA", 51, 7, 2, "AES", 128);
  internal static CipherSuite DheRsaAes256Sha = new CipherSuite
(      "TLS_DHE_RSA_WITH_AES_256_CBC_SHA", 57, 7, 2, "AES", 256);
  internal static CipherSuite DheDssDesSha = new CipherSuite
(      "TLS_DHE_DSS_WITH_DES_CBC_SHA", 18, 5, 2, "DES", 64);
  internal static CipherSuite DheDss3DesSha = new CipherSuite
(      "TLS_DHE_DSS_WITH_3DES_EDE_CBC_SHA", 19, 5, 2, "3DES", 192);
  internal static CipherSuite DheDssAes128Sha = new CipherSuite
(      "TLS_DHE_DSS_WITH_AES_128_CBC_SHA", 50, 5, 2, "AES", 128);
  internal static CipherSuite DheDssAes256Sha = new CipherSuite
(      "TLS_DHE_DSS_WITH_AES_256_CBC_SHA", 56, 5, 2, "AES", 256);
  internal static CipherSuite DhAnonDesSha = new CipherSuite
(      "TLS_DH_ANON_WITH_DES_CBC_SHA", 26, 9, 2, "DES", 64);
  internal static CipherSuite DhAnon3DesSha = new CipherSuite
(      "TLS_DH_ANON_WITH_3DES_EDE_CBC_SHA", 27, 9, 2, "3DES", 192);
  internal static CipherSuite DhAnonAes128Sha = new CipherSuite
(      "TLS_DH_ANON_WITH_AES_128_CBC_SHA", 52, 9, 2, "AES", 128);
  internal static CipherSuite DhAnonAes256Sha = new CipherSuite
(      "TLS_DH_ANON_WITH_AES_256_CBC_SHA", 58, 9, 2, "AES", 256);
  // Names the TLS engine and the cipher states use.
  public static byte[] aae { get { return Pad1Md5; } }
  public static byte[] aaf { get { return Pad1Sha; } }
  public static byte[] aag { get { return Pad2Md5; } }
  public static byte[] aah { get { return Pad2Sha; } }
  public static CipherSuite a(int code) { return FromCode(code); }
  public static CipherSuite a(int[] codes, ibp41km certificate, string allowed, bool excludeAnonymous) { return Select(codes, certificate, allowed, excludeAnonymous); }
  public static int[] b(string list) { return GetCodes(list); }
  public void a(byte[] key, byte[] iv) { SetCipherKeys(key, iv); }
  public void c(byte[] secret) { SetMacSecret(secret); }
  public byte[] t() { return GetMacSecret(); }
  public byte[] a(byte[] data) { return ComputeMac(data); }
  public byte[] b(byte[] data) { return Encrypt(data); }
  public byte[] d(byte[] data) { return Decrypt(data); }
  public int b() { return GetCode(); }
  public byte[] d() { return GetPad2(); }
  public byte[] v() { return GetPad1(); }
  public string e() { return GetMacAlgorithmName(); }
  public int f() { return GetKeyExchange(); }
  public int g() { return GetExpandedKeySize(); }
  public int h() { return GetKeySize(); }
  public bool i() { return IsExport(); }
  public bool k() { return IsAnonymous(); }
  public bool l() { return UsesRsaCertificate(); }
  public int m() { return GetMacSize(); }
  public string p() { return GetKeyExchangeName(); }
  public CipherSuite q() { return CreateInstance(); }
  public string r() { return GetCipherName(); }
  public int s() { return GetBlockSize(); }
}
}
