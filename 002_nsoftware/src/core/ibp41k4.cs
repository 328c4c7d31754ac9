using System;
using System.Text;
using System.Net;
using System.Windows.Forms;
using nsoftware.Sys.Internal.Public;
using nsoftware.Sys.Internal.Signatures;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  internal class ibp41k4 : ibp41x {
    /// <summary>
    /// Bit values of the NTLM negotiate flags field, combined into the flags word of each message
    /// and tested against the server's flags.
    /// </summary>
    private const int NegotiateUnicode = 0x00000001;
    private const int NegotiateOem = 0x00000002;
    private const int RequestTarget = 0x00000004;
    private const int NegotiateNtlm = 0x00000200;
    private const int NtResponseAsLmResponse = 0x00000400;
    private const int DomainSupplied = 0x00001000;
    private const int WorkstationSupplied = 0x00002000;
    private const int AlwaysSign = 0x00008000;
    private const int NegotiateNtlm2 = 0x00080000;
    private const int TargetInfo = 0x00800000;
    private const int NegotiateVersion = 0x02000000;
    private const int Negotiate128 = 0x20000000;

    /// <summary>
    /// Set when the Type 1 message is built, then changed while the server's Type 2 is parsed; its
    /// final value is written into Type 3.
    /// </summary>
    private int negotiatedFlags = 0;
    private bool negotiate = false;
    /// <summary>
    /// Starts as ASCII. It switches to utf-16 once the server's Type 2 sets NegotiateUnicode, and
    /// the Type 3 strings are then encoded with it.
    /// </summary>
    private string charset = AsciiCharset;
    private string user = ibp41x.c;
    private string domain = ibp41x.c;
    private string password = ibp41x.c;
    private string workstation = ibp41x.c;
    private string target = ibp41x.c;
    private nsoftware.Sys.Internal.Public.ibp41a credentials = null;
    private nsoftware.Sys.Internal.Public.ibp41a securityContext = null;

    public ibp41k4(bool useNegotiate) {
      negotiate = useNegotiate;
    }
    ~ibp41k4() {
      this.c();
    }
    /// <summary>
    /// Passes both handles by ref to ibp41p.a. SuppressFinalize then stops the finalizer from
    /// running this again.
    /// </summary>
    public void c() {
      nsoftware.Sys.Internal.Public.ibp41p.a(ref credentials, ref securityContext);
      GC.SuppressFinalize(this);
    }
    public byte[] a(string packageName, string newUser, string newDomain, string newPassword, string newTarget, byte[] serverToken) {
      // Split DOMAIN\user.
      if (newDomain.Length == 0) {
        // Splits only when no domain was given, so "CORP\alice" becomes domain "CORP" and user
        // "alice".
        int backslash = newUser.IndexOf("\\");
        if (backslash > -1) {
          newDomain = TextUtil.a(newUser, 0, backslash);
          newUser = TextUtil.a(newUser, backslash + 1);
        }
      }

      // Remember the new credentials if they changed.
      if (!(newUser.Equals(user) && newDomain.Equals(domain) && newPassword.Equals(password) && newTarget.Equals(target))) {
        user = newUser;
        domain = newDomain;
        password = newPassword;
        target = newTarget;
      }

      // The stored handles go to ibp41p.a by ref, so the same credential and context can be kept
      // across rounds of the exchange.
      if (user.Length == 0 && password.Length == 0) {
        // If the server sends no token, we need to start fresh.
        if (serverToken.Length == 0) {
          // Forget authentication tokens.
          nsoftware.Sys.Internal.Public.ibp41p.a(ref credentials, ref securityContext);
        }
        return nsoftware.Sys.Internal.Public.ibp41p.a(packageName, newTarget, serverToken, negotiate, ref credentials, ref securityContext);
      }

      // With credentials and negotiate set, no message is built and ibp41x.ho is returned.
      if (!negotiate) {
        if (serverToken.Length == 0) {
          return NtlmType1Message();
        }
        return NtlmType3Message(serverToken);
      }
      return ibp41x.ho;
    }
    /// <summary>
    /// Writes the version block: major, minor, build, three zero bytes, then NTLM revision 15.
    /// </summary>
    private static void WriteVersion(Packet buffer) {
      buffer.a(VersionMajor);
      buffer.a(VersionMinor);
      buffer.f(VersionBuild);
      buffer.a(new byte[3]);
      buffer.j(NtlmRevision);
    }
    /// <summary>
    /// flags is a one-element array so that the flag bit set here reaches the caller. The bit is
    /// added only when the encoded value is non-empty.
    /// </summary>
    private static void WriteField(Packet buffer, string value, string fieldCharset, int offset, int[] flags, int flag) {
      WriteField(buffer, GetBytes(value, fieldCharset), offset, flags, flag);
    }
    private static void WriteField(Packet buffer, byte[] value, int offset, int[] flags, int flag) {
      if (value.Length > 0) {
        WriteField(buffer, value, offset);
        flags[0] |= flag;
      }
    }
    private static void WriteField(Packet buffer, string value, string fieldCharset, int offset) {
      WriteField(buffer, GetBytes(value, fieldCharset), offset);
    }
    /// <summary>
    /// Writes an NTLM security buffer header at offset and appends the payload at the end. Length
    /// goes at offset, the same length at offset+2, and the payload's start (the current buffer
    /// length) at offset+4. For example, a 6-byte user name written at 36 puts 6, 6 and the end
    /// position there. An empty value leaves the header zeroed.
    /// </summary>
    private static void WriteField(Packet buffer, byte[] value, int offset) {
      if (value.Length > 0) {
        buffer.a(offset, (long) value.Length);
        buffer.a(offset + 2, (long) value.Length);
        buffer.b(offset + 4, (long) buffer.j());
        buffer.a(value);
      }
    }
    /// <summary>
    /// Layout: signature, type 1, a zero flags word at 12 to be patched later, and zeroed domain
    /// and workstation headers at 16 and 24.
    /// </summary>
    private byte[] NtlmType1Message() {
      Packet buffer = new AlternateOrderPacket();

      buffer.a(Signature);
      buffer.d(1);
      buffer.d(0);

      // Set the domain and host name to null.
      buffer.a(0L);
      buffer.a(0L);
      charset = AsciiCharset;
      string hostname = "";
      try {
        // A failed host lookup leaves the name empty. With negotiate it becomes the target;
        // otherwise the upper-cased name becomes the workstation.
        hostname = Dns.GetHostName();
      }
      catch (Exception) {}
      if (negotiate) {
        target = hostname;
      }
      else {
        workstation = UpperCase(hostname);
      }

      WriteVersion(buffer);

      // Negotiate56 is the uint high bit, cast to int. negotiatedFlags is copied before
      // DomainSupplied or WorkstationSupplied can be added, so those two bits appear only in this
      // Type 1 message.
      int[] flags = new int[]{(int) Negotiate56 | Negotiate128 | NegotiateVersion | NegotiateNtlm2 | AlwaysSign | NegotiateNtlm | RequestTarget | NegotiateOem | NegotiateUnicode};
      negotiatedFlags = flags[0];
      WriteField(buffer, domain, charset, 16, flags, DomainSupplied);
      WriteField(buffer, workstation, charset, 24, flags, WorkstationSupplied);
      // The flags are patched in last, after WriteField has added any supplied bits.
      buffer.b(12, (long) flags[0]);
      return buffer.k();
    }
    /// <summary>
    /// Parses the server's Type 2 message (signature, type, target name header, flags, challenge,
    /// target info, version) and then builds the Type 3 reply with the responses.
    /// </summary>
    private byte[] NtlmType3Message(byte[] serverToken) {
      Packet type2 = new AlternateOrderPacket(serverToken);
      if (!type2.l().Equals(Signature)) {
        throw new LibraryException(0, "Could not process server's NTLM authentication token: invalid signature.");
      }
      if (type2.h() != 2) {
        throw new LibraryException(0, "Could not process server's NTLM authentication token: invalid message type.");
      }
      int domainLength = type2.f();
      type2.f();
      int domainOffset = type2.h();
      string serverDomain = ibp41x.c;
      int flags = type2.h();

      if ((flags & NegotiateUnicode) == NegotiateUnicode) {
        // Unicode supported: clear the OEM flag and switch to UTF-16.
        negotiatedFlags &= ~NegotiateOem;
        charset = UnicodeCharset;
      }
      else {
        // The server must offer Unicode or OEM, and at least one of NTLM or NTLM2; otherwise a
        // LibraryException is thrown.
        if ((flags & NegotiateOem) != NegotiateOem) {
          throw new LibraryException(0, "Could not process server's NTLM authentication token: no charset negotiated.");
        }
      }

      if ((flags & NegotiateNtlm2) != NegotiateNtlm2 && (flags & NegotiateNtlm) != NegotiateNtlm) {
        throw new LibraryException(0, "Could not process server's NTLM authentication token: no NTLM version negotiated.");
      }

      // The target name is decoded with the charset chosen above, so a Unicode server's name is
      // read as UTF-16.
      if ((flags & RequestTarget) == RequestTarget) {
        // Target name support.
        byte[] serverDomainBytes = type2.b(domainOffset, domainLength);
        serverDomain = GetString(serverDomainBytes, charset);
        negotiatedFlags |= TargetInfo;
      }

      // An 8-byte server challenge, followed by 8 context bytes.
      byte[] serverChallenge = type2.e(8);
      byte[] context = type2.e(8);

      int targetInfoLength = type2.f();
      type2.f();
      int targetInfoOffset = type2.h();
      nsoftware.core.j2cs.ibp41d serverInfo = new nsoftware.core.j2cs.ibp41d();
      // Target info blocks are read one by one until a block whose a field is 0, which ends the
      // list.
      if ((flags & TargetInfo) == TargetInfo) {
        Packet infoBuffer = new AlternateOrderPacket(type2.b(targetInfoOffset, targetInfoLength));
        for (ibp41ag infoBlock = new ibp41ag(infoBuffer); infoBlock.a != 0; infoBlock = new ibp41ag(infoBuffer)) {
          serverInfo.a(infoBlock);
        }
      }

      byte type2Version = type2.b();
      byte type2Subversion = type2.b();
      short build = type2.f();
      type2.e(3);
      byte ntlmRevision = type2.b();

      // Type 3 layout: signature and type 3, then six zeroed security buffer headers at 12 (LM),
      // 20 (NT), 28 (domain), 36 (user), 44 (workstation) and 52 (session key), then flags at 60
      // and the version.
      Packet buffer = new AlternateOrderPacket();
      buffer.a(Signature);
      buffer.d(3);
      buffer.a(0L);
      buffer.a(0L);
      buffer.a(0L);
      buffer.a(0L);
      buffer.a(0L);
      buffer.a(0L);
      buffer.d(negotiatedFlags);
      WriteVersion(buffer);

      // The NT hash is MD4 over the UTF-16 bytes of the password.
      byte[] ntSessionBaseKey = NtHash();
      byte[] ntResponse = null;
      byte[] lmResponse = null;
      byte[] clientContext = ibp41x.ho;
      // NTLM2 session response: 8 random nonce bytes. The NT response DES-encrypts the first 8
      // bytes of MD5(challenge || nonce), and the LM response is the nonce followed by 16 zero
      // bytes.
      if ((negotiatedFlags & NegotiateNtlm2) == NegotiateNtlm2) {
        byte[] nonce = new byte[8];
        NonceGenerator.GetNonZeroBytes(nonce);
        Packet nt = new AlternateOrderPacket();
        nt.a(serverChallenge);
        nt.a(nonce);
        ntResponse = CreateResponse(ntSessionBaseKey, Md5(nt.k()));
        lmResponse = new byte[24];
        Array.Copy(nonce, 0, lmResponse, 0, 8);
        for (int i = 8; i < 24; i++) {
          lmResponse[i] = 0;
        }
      }
      else {
        // Without NTLM2 the NT response encrypts the server challenge directly. The LM response
        // either reuses it or is built from the LM hash of the password.
        ntResponse = CreateResponse(ntSessionBaseKey, serverChallenge);
        if ((negotiatedFlags & NtResponseAsLmResponse) == NtResponseAsLmResponse) {
          lmResponse = ntResponse;
        }
        else {
          byte[] lmSessionBaseKey = LmHash(password);
          lmResponse = CreateResponse(lmSessionBaseKey, serverChallenge);
        }
      }

      // Payloads are appended in this order. Each header records its own payload offset, so the
      // headers do not have to be written in payload order.
      WriteField(buffer, domain, charset, 28);
      WriteField(buffer, user, charset, 36);
      WriteField(buffer, workstation, charset, 44);
      WriteField(buffer, lmResponse, 12);
      WriteField(buffer, ntResponse, 20);
      WriteField(buffer, clientContext, 52);

      return buffer.k();
    }
    private static byte[] GetBytes(string value, string encodingName) {
      try {
        return Encoding.GetEncoding(encodingName).GetBytes(value);
      }
      catch (Exception ex) {
        throw new LibraryException(ex, 0, "Could not get bytes for charset \"" + encodingName + "\".");
      }
    }
    private static string GetString(byte[] data, string encodingName) {
      try {
        return Encoding.GetEncoding(encodingName).GetString(data, 0, data.Length);
      }
      catch (Exception ex) {
        throw new LibraryException(ex, 0, "Could not get string for charset \"" + encodingName + "\".");
      }
    }
    private static byte[] Md4(byte[] data) {
      Md4 algorithm = new Md4();
      try {
        byte[] hash = algorithm.ComputeHash(data);
        return hash;
      }
      catch (System.Security.Cryptography.CryptographicException ex) {
        throw new LibraryException(ex, 0, "Could not create MD4 hash.");
      }
    }
    private static byte[] Md5(byte[] data) {
      System.Security.Cryptography.MD5CryptoServiceProvider algorithm = new System.Security.Cryptography.MD5CryptoServiceProvider();
      try {
        byte[] hash = algorithm.ComputeHash(data);
        return hash;
      }
      catch (System.Security.Cryptography.CryptographicException ex) {
        throw new LibraryException(ex, 0, "Could not create MD5 hash.");
      }
    }
    /// <summary>
    /// Spreads the 56 bits of a 7-byte key over 8 bytes, 7 bits per byte in the top bits, then sets
    /// the low bit to give each byte odd parity. For example, an input of 0x00 gives bytes of 0x01,
    /// while 0xFE already has seven ones and stays 0xFE.
    /// </summary>
    private static byte[] CreateDesKey(byte[] keyBytes) {
      byte[] durableKey = new byte[8];

      durableKey[0] = (byte) (keyBytes[0] & 0xFE);
      durableKey[1] = (byte) (((keyBytes[0] << 7) | ((keyBytes[1] & 0xFF) >> 1)) & 0xFE);
      durableKey[2] = (byte) (((keyBytes[1] << 6) | ((keyBytes[2] & 0xFF) >> 2)) & 0xFE);
      durableKey[3] = (byte) (((keyBytes[2] << 5) | ((keyBytes[3] & 0xFF) >> 3)) & 0xFE);
      durableKey[4] = (byte) (((keyBytes[3] << 4) | ((keyBytes[4] & 0xFF) >> 4)) & 0xFE);
      durableKey[5] = (byte) (((keyBytes[4] << 3) | ((keyBytes[5] & 0xFF) >> 5)) & 0xFE);
      durableKey[6] = (byte) (((keyBytes[5] << 2) | ((keyBytes[6] & 0xFF) >> 6)) & 0xFE);
      durableKey[7] = (byte) ((keyBytes[6] << 1) & 0xFE);

      for (int i = 0; i < durableKey.Length; i++) {
        byte b = durableKey[i];
        bool parity = (((b >> 7) ^ (b >> 6) ^ (b >> 5) ^ (b >> 4) ^ (b >> 3) ^ (b >> 2) ^ (b >> 1)) & 0x01) == 0;
        if (parity) {
          durableKey[i] |= 1;
        }
      }

      return durableKey;
    }
    /// <summary>
    /// Encrypts exactly one 8-byte block with ECB and no padding into output at offset. Weak and
    /// semi-weak keys are not passed to the cipher; those 8 output bytes are zeroed instead.
    /// </summary>
    private static void DesEncrypt(byte[] key, byte[] data, byte[] output, int offset) {
      if (DesAlgorithm.IsWeakKey(key) || DesAlgorithm.IsSemiWeakKey(key)) {
        for (int i = offset; i < offset + 8; i++) {
          output[i] = 0;
        }
      }
      else {
        try {
          DesAlgorithm cipher = new DesAlgorithm();
          CryptoHelper.a(cipher, System.Security.Cryptography.PaddingMode.None);
          CryptoHelper.a(cipher, System.Security.Cryptography.CipherMode.ECB);
          CryptoHelper.a(cipher, key);
          cipher.CreateEncryptor().TransformBlock(data, 0, 8, output, offset);
        }
        catch (Exception ex) {
          throw new LibraryException(ex, 0, "Could not DES-encrypt data.");
        }
      }
    }
    private static byte[] CreateResponse(byte[] hash, byte[] challenge) {
      // The 16-byte hash is padded with zero bytes to 21 bytes and split into three 7-byte keys.
      byte[] passwordHash1 = TextUtil.h(hash, 0, 7);

      byte[] passwordHash2 = TextUtil.h(hash, 7, 7);

      byte[] passwordHash3 = new byte[7];
      // The third key is bytes 14 and 15 of the hash followed by five zeros from the new array.
      // Each of the three keys encrypts the first 8 bytes of the challenge, giving the 24-byte
      // response.
      passwordHash3[0] = hash[14];
      passwordHash3[1] = hash[15];
      byte[] response = new byte[24];
      DesEncrypt(CreateDesKey(passwordHash1), challenge, response, 0);
      DesEncrypt(CreateDesKey(passwordHash2), challenge, response, 8);
      DesEncrypt(CreateDesKey(passwordHash3), challenge, response, 16);

      return response;
    }
    private static string UpperCase(string value) {
      return value.ToUpper();
    }
    private byte[] NtHash() {
      return Md4(GetBytes(password, UnicodeCharset));
    }
    /// <summary>
    /// Upper-cases the secret and encodes it as ASCII. The first 14 bytes are split into two
    /// zero-padded 7-byte halves, and anything longer is ignored. Each half, turned into a DES key,
    /// encrypts the constant LmMagic into one 8-byte half of the 16-byte result.
    /// </summary>
    private static byte[] LmHash(string secret) {
      byte[] responseKeyLM = GetBytes(secret.ToUpper(), "US-ASCII");

      byte[] key1 = new byte[7];
      byte[] key2 = new byte[7];

      int i = 0;
      int stop = Math.Min(7, responseKeyLM.Length);
      for (; i < stop; i++) {
        key1[i] = responseKeyLM[i];
      }
      for (; i < 7; i++) {
        key1[i] = 0;
      }

      stop = Math.Min(14, responseKeyLM.Length);
      for (; i < stop; i++) {
        key2[i - 7] = responseKeyLM[i];
      }
      for (; i < 14; i++) {
        key2[i - 7] = 0;
      }

      byte[] lmHash = new byte[16];
      DesEncrypt(CreateDesKey(key1), LmMagic, lmHash, 0);
      DesEncrypt(CreateDesKey(key2), LmMagic, lmHash, 8);

      return lmHash;
    }
    /// <summary>
    /// Supplies the random client nonce for NTLM2 session responses.
    /// </summary>
    static System.Security.Cryptography.RandomNumberGenerator NonceGenerator = new System.Security.Cryptography.RNGCryptoServiceProvider();
    static string Signature = "NTLMSSP";
    static uint Negotiate56 = 2147483648u;
    static byte VersionMajor = (byte) 0;
    static byte VersionMinor = (byte) 0;
    static int VersionBuild = 0;
    static int NtlmRevision = 15;
    static string AsciiCharset = "ASCII";
    static string UnicodeCharset = "utf-16";
    static byte[] LmMagic = new byte[] {75, 71, 83, 33, 64, 35, 36, 37};
  }
}
