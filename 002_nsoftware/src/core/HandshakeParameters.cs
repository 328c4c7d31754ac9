using System;
using System.Security.Cryptography;
using nsoftware.IBizPay;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.core
{
internal class HandshakeParameters
{
  public short Version;
  public short CipherSuiteCode;
  public byte[] ClientRandom;
  public byte[] ServerRandom;
  public byte[] SessionId;
  public byte[] MasterSecret;
  public ibp41km LocalCertificate;
  bool hasRsaParameters = false;
  private static object temporaryKeyLock = new object();
  private static bool temporaryKeyCreated = false;
  private static RSAParameters temporaryKey;
  private RSAParameters rsaParameters;
  public DiffieHellman ExchangeKey;
  public bool IsClient = true;
  public bool IsResumed = false;
  public ibp41d PeerCertificates = new ibp41d();
  public CipherState ServerState = new CipherState();
  public CipherState ClientState = new CipherState();
  public bool IsSsl3()
  {
    return Version == 768;
  }
  
  public bool IsTls()
  {
    return Version >= 769;
  }
  
  public bool IsTls12()
  {
    return Version == 771;
  }
  
  public bool ClientCipherActive()
  {
    return ClientState.b();
  }
  
  public bool ServerCipherActive()
  {
    return ServerState.b();
  }
  
  public void SetRsaParameters(RSAParameters parameters)
  {
    rsaParameters = parameters;
    hasRsaParameters = true;
  }
  
  public int GetKeySize()
  {
    if (ExchangeKey != null)
      return ExchangeKey.f();
    if (UsesTemporaryRsaKey())
      return 512;
    try
    {
      RSAParameters parameters = IsClient ? GetRsaPublicKey(GetPeerCertificate())
         : GetRsaPrivateKey(LocalCertificate);
      return new ibp41fs(parameters.Modulus).j();
    }
    catch (Exception )
    {
      return 0;
    }
  }
  
  public ibp41km GetPeerCertificate()
  {
    if (PeerCertificates.c() == 0)
    {
      return null;
    }
    else
    {
      ibp41km certificate = (ibp41km)PeerCertificates.d(0);
      return certificate;
    }
  }
  
  public void SetLocalCipherKeys(byte[] key, byte[] iv)
  {
    if (IsClient)
    {
      ClientState.a(key, iv);
    }
    else
    {
      ServerState.a(key, iv);
    }
  }
  
  public void SetRemoteCipherKeys(byte[] key, byte[] iv)
  {
    if (IsClient)
    {
      ServerState.a(key, iv);
    }
    else
    {
      ClientState.a(key, iv);
    }
  }
  
  public void SetMacSecrets(byte[] localSecret, byte[] remoteSecret)
  {
    if (IsClient)
    {
      ServerState.a(remoteSecret);
      ClientState.a(localSecret);
    }
    else
    {
      ServerState.a(localSecret);
      ClientState.a(remoteSecret);
    }
  }
  
  public string GetFinishedLabel(bool local)
  {
    if (local)
    {
      if (IsSsl3())
      {
        return IsClient ? TlsUtil.ClientSender : TlsUtil.ServerSender;
      }
      else return IsClient ? TlsUtil.ClientFinishedLabel : TlsUtil.ServerFinishedLabel;
    }
    if (IsSsl3())
    {
      return IsClient ? TlsUtil.ServerSender : TlsUtil.ClientSender;
    }
    else return IsClient ? TlsUtil.ServerFinishedLabel : TlsUtil.ClientFinishedLabel;
  }
  
  public SessionEntry CreateSessionInfo()
  {
    return new SessionEntry(ClientRandom, ServerRandom);
  }
  
  public void CopyFrom(HandshakeParameters other)
  {
    SessionId = other.SessionId;
    CipherSuiteCode = other.CipherSuiteCode;
    IsResumed = other.IsResumed;
    ServerRandom = other.ServerRandom;
    rsaParameters = other.rsaParameters;
    hasRsaParameters = other.hasRsaParameters;
    LocalCertificate = other.LocalCertificate;
    PeerCertificates = other.PeerCertificates;
    Version = other.Version;
    MasterSecret = other.MasterSecret;
    ClientRandom = other.ClientRandom;
  }
  
  public bool UsesTemporaryRsaKey()
  {
    if (ServerState.abf.IsExport())
    {
      if (LocalCertificate != null)
      {
        try
        {
          RSAParameters parameters = GetRsaPrivateKey(LocalCertificate);
          return new ibp41fs(parameters.Modulus).j() > 512;
        }
        catch (CryptographicException )
        {
          return true;
        }
      }
      else return true;
    }
    else
      return false;
  }
  
  public static RSAParameters GetTemporaryRsaKey()
  {
    if (!temporaryKeyCreated)
    {
      lock (temporaryKeyLock)
      {
        if (!temporaryKeyCreated)
        {
          RSA rsa = (RSA)CryptoHelper.a("RSA", ibp41d4.r);
          CryptoHelper.a(rsa, 512);
          temporaryKey = rsa.ExportParameters(true);
          temporaryKeyCreated = true;
        }
      }
    }
    return temporaryKey;
  }
  
  public byte[] Prf(byte[] secret, string label, byte[] seed, int length)
  {
    byte[] labelAndSeed = seed;
    if (label.Length > 0)
    {
      labelAndSeed = TlsUtil.Concat(TextUtil.e(label), seed);
    }
    if (IsSsl3())
    {
      return Ssl3Prf(secret, labelAndSeed, length);
    }
    else if (IsTls12())
    {
      throw new LibraryException(278, "TLS 1.2 Not supported yet");
    }
    return TlsPrf
(secret, labelAndSeed, length);
  }
  
  public byte[] TlsPrf(byte[] secret, byte[] seed, int length)
  {
    int secretLength = secret.Length;
    int half = (int)Math.Ceiling(secretLength / 2.0);
    byte[] firstHalf = new byte[half];
    byte[] secondHalf = new byte[half];
    ibp41o.a(secret, 0, firstHalf, 0, half);
    ibp41o.a(secret, secretLength - half, secondHalf, 0, half);
    HMAC md5 = new HMACMD5(firstHalf);
    HMAC sha1 = new HMACSHA1(secondHalf);
    byte[] md5Output = this.PHash(md5, seed, length);
    byte[] sha1Output = this.PHash(sha1, seed, length);
    byte[] result = new byte[md5Output.Length];
    for (int i = 0; i < result.Length; i++)
    {
      result[i] = (byte)(md5Output[i] ^ sha1Output[i]);
    }
    return result;
  }
  
  public byte[] Ssl3Prf(byte[] secret, byte[] seed, int length)
  {
    HashAlgorithm md5 = HashAlgorithm.Create("MD5");
    HashAlgorithm sha1 = HashAlgorithm.Create("SHA1");
    byte letter = (byte)'A';
    byte[] result = new byte[length];
    byte[] prefix = new byte[100];
    int prefixLength = 1;
    int remaining = result.Length;
    int offset = 0;
    while (remaining > 0)
    {
      for (int i = 0; i < prefixLength; i++)
      {
        prefix[i] = letter;
      }
      sha1.Initialize();
      sha1.TransformBlock(prefix, 0, prefixLength, prefix, 0);
      sha1.TransformBlock(secret, 0, secret.Length, secret, 0);
      sha1.TransformFinalBlock(seed, 0, seed.Length);
      byte[] inner = CryptoHelper.a(sha1);
      md5.Initialize();
      md5.TransformBlock(secret, 0, secret.Length, secret, 0);
      md5.TransformFinalBlock(inner, 0, inner.Length);
      byte[] block = CryptoHelper.a(md5);
      ibp41o.a(block, 0, result, offset, block.Length);
      remaining -= block.Length;
      offset += block.Length;
      prefixLength += 1;
      letter += 1;
    }
    return result;
  }
  
  public byte[] PHash(HMAC hmac, byte[] seed, int length)
  {
    byte[] result = new byte[length];
    byte[] current = seed;
    int hashSize = hmac.HashSize / 8;
    byte[] buffer = new byte[hashSize + seed.Length];
    ibp41o.a(seed, 0, buffer, hashSize, seed.Length);
    int remaining = length;
    int offset = 0;
    while (remaining > 0)
    {
      byte[] next = hmac.ComputeHash(current);
      ibp41o.a(next, 0, buffer, 0, next.Length);
      byte[] block = hmac.ComputeHash(buffer);
      int count = Math.Min(block.Length, remaining);
      ibp41o.a(block, 0, result, offset, count);
      offset += count;
      remaining -= count;
      current = next;
    }
    return result;
  }
  
  public void WriteEncryptedPreMaster(byte[] preMaster, Packet writer)
  {
    ibp41km certificate = GetPeerCertificate();
    byte[] encrypted = null;
    if (certificate.t() == 1)
    {
      encrypted = CryptoHelper.a(GetRsaPublicKey(certificate), preMaster, ibp41d4.r);
      int length = encrypted.Length;
      if ((encrypted.Length & 1) != 0)
        length -= 1;
      if (IsTls())
      {
        writer.f(length);
      }
      writer.a(encrypted, encrypted.Length - length, length);
    }
    else
    {
      throw new LibraryException
(278, "Public Key Encryption only supported with RSA certificates"
);
    }
  }
  
  public byte[] DecryptPreMaster(byte[] encrypted)
  {
    ibp41km certificate = LocalCertificate;
    if (certificate.t() == 1)
    {
      RSAParameters parameters = UsesTemporaryRsaKey
() ? GetTemporaryRsaKey() : GetRsaPrivateKey
(certificate);
      return StripLeadingZero
(CryptoHelper.a(parameters, encrypted, false, ibp41d4.r));
    }
    else
    {
      throw new LibraryException
(278, "Public Key Encryption only supported with RSA certificates"
);
    }
  }
  
  public bool VerifyPeerSignature(byte[] data, byte[] signature)
  {
    ibp41km certificate = GetPeerCertificate();
    return this.VerifySignature(certificate, data, signature);
  }
  
  public bool VerifySignature(ibp41km certificate, byte[] data, byte[] signature)
  {
    if (certificate.t() == 1)
    {
      return CryptoHelper.a(GetRsaPublicKey(certificate), signature, data, "MD5SHA1", ibp41d4.r);
    }
    ibp41de decoder = new ibp41de(signature);
    decoder.q();
    byte[] rawSignature = TlsUtil.Concat(ToBytes
(decoder.c()), ToBytes(decoder.c()));
    return CryptoHelper.a(this.GetDsaPublicKey(certificate), rawSignature, data, "SHA1", ibp41d4.r);
  }
  
  public byte[] Sign(byte[] data)
  {
    ibp41km certificate = LocalCertificate;
    if (certificate.t() == 1)
    {
      return StripLeadingZero
(CryptoHelper.a(GetRsaPrivateKey(certificate), data, "MD5SHA1", ibp41d4.r));
    }
    else
    {
      byte[] rawSignature = CryptoHelper.a(GetDsaPrivateKey(certificate), data, "SHA1", ibp41d4.r);
      byte[] r = new byte[20];
      byte[] s = new byte[rawSignature.Length - r.Length];
      ibp41o.a(rawSignature, 0, r, 0, r.Length);
      ibp41o.a(rawSignature, r.Length, s, 0, s.Length);
      ibp41de encoder = new ibp41de();
      encoder.u();
      encoder.b(r, 2);
      encoder.b(s, 2);
      return encoder.i();
    }
  }
  
  public static byte[] StripLeadingZero(byte[] data)
  {
    if (data[0] == 0)
    {
      byte[] result = new byte[data.Length - 1];
      ibp41o.a(data, 1, result, 0, result.Length);
      return result;
    }
    else
      return data;
  }
  private RSAParameters GetRsaPrivateKey(ibp41km certificate)
  {
    if (certificate == null)
      throw new LibraryException
(278, "Have no Certificate to get private keys from");
    RSAParameters parameters = default(RSAParameters);
    IEntryValueSource key = (IEntryValueSource)
certificate.e();
    parameters.Modulus = this.ToBytes
(key.bk());
    parameters.D = this.ToBytes(key.bj
());
    if (key is IExtendedValueSource)
    {
      IExtendedValueSource fullKey = (IExtendedValueSource)
key;
      parameters.Exponent = this.ToBytes
(fullKey.bd());
      parameters.P = this.ToBytes(fullKey.be
());
      parameters.Q = this.ToBytes(fullKey.bf());
      parameters.DP = this.ToBytes(fullKey.bg());
      parameters.DQ = this.ToBytes(fullKey.bh());
      parameters.InverseQ = this.ToBytes(fullKey.bi());
    }
    return parameters;
  }
  
  private RSAParameters GetRsaPublicKey(ibp41km certificate)
  {
    if (certificate != null && certificate.t() == 1)
    {
      if (hasRsaParameters)
      {
        return rsaParameters;
      }
      IKeyedValueSource key = (IKeyedValueSource)
certificate.b();
      RSAParameters parameters = default(RSAParameters);
      if (key != null)
      {
        parameters.Modulus = this.ToBytes
(key.bk());
        parameters.Exponent = this.ToBytes
(key.a());
      }
      return parameters;
    }
    else
      throw new LibraryException(278, "No RSA Public Key Available");
  }
  
  private DSAParameters GetDsaPrivateKey(ibp41km certificate)
  {
    if (certificate == null)
    {
      throw new LibraryException
(278, "Have no Certificate to get private keys from");
    }
    ICompositeValueSource key = (ICompositeValueSource)
certificate.e();
    DSAParameters parameters = default(DSAParameters);
    IValueGroup domain = null;
    if (key != null)
    {
      parameters.X = this.ToBytes
(key.cn());
      domain = key.c1();
    }
    if (domain != null)
    {
      parameters.P = this.ToBytes
(domain.cx());
      parameters.G = this.ToBytes
(domain.cz());
      parameters.Q = this.ToBytes
(domain.cy());
    }
    return parameters;
  }
  
  private DSAParameters GetDsaPublicKey(ibp41km certificate)
  {
    if (certificate != null && certificate.t() == 2)
    {
      IGroupedValueSource key = (IGroupedValueSource)
certificate.b();
      if (key != null)
      {
        DSAParameters parameters = default(DSAParameters);
        IValueGroup domain = null;
        if (key != null)
        {
          parameters.Y = this.ToBytes
(key.c0());
          domain = key.c1();
        }
        if (domain != null)
        {
          parameters.P = this.ToBytes
(domain.cx());
          parameters.G = this.ToBytes
(domain.cz());
          parameters.Q = this.ToBytes
(domain.cy());
        }
        return parameters;
      }
    }
    throw new LibraryException
(278, "No DSA Public Key Available");
  }
  
  private byte[] ToBytes(ibp41fs value)
  {
    if (value == null)
    {
      return null;
    }
    else return value.l();
  }
  // The content octets of an ASN.1 INTEGER, through the integer type.
  private byte[] ToBytes(byte[] value)
  {
    return value == null ? null : ToBytes(new ibp41fs(1, value));
  }
  // Names the TLS engine (ibp41c7) uses.  The engine hands keys over in
  // client/server order and reads through n, writes through o.
  public bool aao { get { return IsClient; } set { IsClient = value; } }
  public bool aap { get { return IsResumed; } set { IsResumed = value; } }
  public short aaq { get { return Version; } set { Version = value; } }
  public short aar { get { return CipherSuiteCode; } set { CipherSuiteCode = value; } }
  public byte[] aas { get { return SessionId; } set { SessionId = value; } }
  public byte[] aat { get { return MasterSecret; } set { MasterSecret = value; } }
  public byte[] aau { get { return ClientRandom; } set { ClientRandom = value; } }
  public byte[] aav { get { return ServerRandom; } set { ServerRandom = value; } }
  public ibp41d aaw { get { return PeerCertificates; } set { PeerCertificates = value; } }
  public ibp41km aax { get { return LocalCertificate; } set { LocalCertificate = value; } }
  public DiffieHellman m { get { return ExchangeKey; } set { ExchangeKey = value; } }
  public CipherState n
  {
    get { return IsClient ? ServerState : ClientState; }
    set { if (IsClient) ServerState = value; else ClientState = value; }
  }
  public CipherState o
  {
    get { return IsClient ? ClientState : ServerState; }
    set { if (IsClient) ClientState = value; else ServerState = value; }
  }
  public static byte[] a(byte[] data) { return StripLeadingZero(data); }
  public static RSAParameters a() { return GetTemporaryRsaKey(); }
  public void a(HandshakeParameters other) { CopyFrom(other); }
  public void a(RSAParameters parameters) { SetRsaParameters(parameters); }
  public string a(bool local) { return GetFinishedLabel(local); }
  public void a(byte[] preMaster, Packet writer) { WriteEncryptedPreMaster(preMaster, writer); }
  public byte[] a(byte[] secret, string label, byte[] seed, int length) { return Prf(secret, label, seed, length); }
  public void a(byte[] key, byte[] iv)
  {
    if (IsClient) SetLocalCipherKeys(key, iv); else SetRemoteCipherKeys(key, iv);
  }
  public void c(byte[] key, byte[] iv)
  {
    if (IsClient) SetRemoteCipherKeys(key, iv); else SetLocalCipherKeys(key, iv);
  }
  public void d(byte[] clientSecret, byte[] serverSecret)
  {
    if (IsClient) SetMacSecrets(clientSecret, serverSecret); else SetMacSecrets(serverSecret, clientSecret);
  }
  public int b() { return GetKeySize(); }
  public byte[] b(byte[] encrypted) { return DecryptPreMaster(encrypted); }
  public bool b(byte[] data, byte[] signature) { return VerifyPeerSignature(data, signature); }
  public ibp41km c() { return GetPeerCertificate(); }
  public byte[] c(byte[] data) { return Sign(data); }
  public bool d() { return IsClient ? ClientCipherActive() : ServerCipherActive(); }
  public bool g() { return IsClient ? ServerCipherActive() : ClientCipherActive(); }
  public bool e() { return IsSsl3(); }
  public bool f() { return IsTls(); }
  public bool h() { return IsTls12(); }
  public SessionEntry i() { return CreateSessionInfo(); }
  public bool j() { return UsesTemporaryRsaKey(); }
}
}
