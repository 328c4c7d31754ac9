/*
 * Supplies managed cryptographic building blocks: DSA key generation, signing and verification; an
 * MD4 hash; a hash that joins MD5 and SHA-1 digests; password-and-salt key and IV derivation; and
 * a counter-based SHA-1 mask generator. ManagedDsa keeps its domain parameters and keys in fields
 * that ImportParameters sets or that ExportParameters generates on first use, and signing or
 * verifying before either has run throws. The hash classes follow HashAlgorithm's cycle, where
 * HashCore takes data, HashFinal produces the value and Initialize resets for the next message.
 * Several classes add short-named methods that just forward to their descriptive counterparts.
 */
using System;
using System.IO;
using System.Text;
using System.Security.Cryptography;
namespace nsoftware.core
{
  /// <summary>
  /// A DSA whose parameters and keys live in the ibp41fs fields below; signatures are the r bytes
  /// followed by the s bytes, and VerifySignature reads them back as two 20-byte halves.
  /// </summary>
  internal class ManagedDsa : DSA
  {
    /// <summary>
    /// Counts the candidate m_p values tried during the last parameter generation; it is reset for
    /// each new seed and kept afterwards.
    /// </summary>
    private int m_counter = 0;
    /// <summary>
    /// Used only by parameter generation; signing and verifying take an already computed hash from
    /// the caller.
    /// </summary>
    private HashAlgorithm m_sha = new SHA1CryptoServiceProvider();
    private ibp41fs m_p = null;
    private ibp41fs m_q = null;
    private ibp41fs m_G = null;
    private ibp41fs m_y = null;
    private ibp41fs m_x = null;
    private ibp41fs m_seed = null;
    /// <summary>
    /// When set, ImportParameters checks the size of the imported p against LegalKeySizesValue.
    /// </summary>
    private bool m_enforceFips = false;
    public ManagedDsa(bool enforceFips) 
    { 
      m_enforceFips = enforceFips; 
      // This allows key sizes from 512 to 1024 bits in steps of 64, and parameter generation uses
      // KeySizeValue to size p.
      LegalKeySizesValue = new KeySizes[1]; 
      LegalKeySizesValue[0] = new KeySizes(512, 1024, 64); 
      KeySizeValue = 1024; 
    }
    public override byte[] CreateSignature(byte[] rgbHash)
    {
      if (rgbHash == null)
        throw new ArgumentNullException("rgbHash");
      if (m_G == null)
        throw new CryptographicException("DSA parameters not set.");
      if (m_x == null)
        throw new CryptographicException("Cannot sign without a private key.");

      // k comes from len random bytes, where len is m_q.j() divided by 8. It is drawn again until
      // k.b(ibp41fs.hf) is positive and k.b(m_q) is negative, which is the same range check that
      // is applied to x, r and s.
      int len = m_q.j() / 8;
      byte[] randomSeed = new byte[len];
      RandomNumberGenerator rand = RandomNumberGenerator.Create();
      ibp41fs k;
      do
      {
        rand.GetBytes(randomSeed);
        k = new ibp41fs(1, randomSeed);
      } while (!((k.b(ibp41fs.hf) > 0) && (k.b(m_q) < 0)));
      ibp41fs i_rgbHash = new ibp41fs(1, rgbHash);
      // r depends only on k and the domain parameters. s and u then combine the inverse-derived s,
      // the hash and m_x·r, and both values are reduced with m_q.
      ibp41fs r = m_G.b(k, m_p).c(m_q); 
      ibp41fs s = k.a(m_q);
      
      ibp41fs t = i_rgbHash.e(m_x.d(r)); 
      ibp41fs u = s.d(t).c(m_q);

      byte[] qR = CryptoHelper.a(r);
      byte[] qS = CryptoHelper.a(u);
      // The signature is r's bytes followed by u's bytes, which is the layout that VerifySignature
      // splits at byte 20.
      byte[] sig = new byte[qR.Length + qS.Length]; 
      System.Array.Copy(qR, 0, sig, 0, qR.Length);
      System.Array.Copy(qS, 0, sig, qR.Length, qS.Length);

      return sig;
    }
    /// <summary>
    /// Generates a fresh m_q, m_p, m_G, private m_x and public m_y in that order. Each later value
    /// depends on the earlier ones, so the steps cannot be reordered.
    /// </summary>
    private void parametryzuj()
    {
      RandomNumberGenerator rand = RandomNumberGenerator.Create();
      byte[] randomSeed = new byte[20];
      bool done = false;
      while (!done)
      {
        // Each pass draws a new 20-byte seed and builds m_q from it, repeating until m_q.i(20)
        // accepts the result.
        while (true)
        {
          rand.GetBytes(randomSeed);
          m_seed = new ibp41fs(1, randomSeed);
          byte[] nextSeed = CryptoHelper.a(m_seed.e(ibp41fs.hg).c(TWO_POW_160));
          byte[] seedHash = m_sha.ComputeHash(randomSeed);
          byte[] nextHash = m_sha.ComputeHash(nextSeed);
          byte[] uint160 = new byte[20];
          for (int i = 0; i < uint160.Length; i++)
            uint160[i] = (byte)(seedHash[i] ^ nextHash[i]);
          // Setting the top bit of the first byte and the low bit of the last byte fixes the
          // candidate's highest and lowest bits before it is read as m_q.
          uint160[0] |= 0x80;
          uint160[19] |= 0x01;
          m_q = new ibp41fs(1, uint160);
          if (m_q.i(20))
            break;
        }

        int offset = 2;
        // For the default 1024-bit size, n = 1023 / 160 = 6 and b = 1023 % 160 = 63. Each
        // candidate therefore joins n + 1 = 7 digests, and the last digest is trimmed using b.
        int n = (KeySizeValue - 1) / 160;
        int b = (KeySizeValue - 1) % 160;
        ibp41fs X = null;

        m_counter = 0;
        // At most 4096 m_p candidates are tried per seed; after that the outer loop starts over
        // with a new seed and a new m_q.
        while (m_counter < 4096)
        {
          int i;
          for (i = 0; i <= n; i ++)
          {
            // The hashed value is derived from the seed, the running offset and the block index i,
            // so every digest in every attempt gets distinct input.
            byte[] quintbytes = CryptoHelper.a(m_seed.e(ibp41fs.a((long)offset)).e(ibp41fs.a((long)i)).c(TWO_POW_160));
            ibp41fs W = new ibp41fs(1, m_sha.ComputeHash(quintbytes));
            if (i == 0)
            {
              X = W;
            }
            else if (i == n)
            {
              // Only the last digest, i == n, is first combined with TWO.h(b) before being placed
              // at position i·160.
              X = X.e(W.c(TWO.h(b)).d(TWO.h(i * 160)));
            }
            else 
            {
              X = X.e(W.d(TWO.h(i * 160)));
            }
          }
          ibp41fs c = X.e(TWO.h(KeySizeValue - 1));
          ibp41fs p = c.c(TWO.d(m_q));
          m_p = c.h(p.h(ibp41fs.hg));
          // A candidate is accepted only when m_p.b(TWO.h(KeySizeValue − 1)) is not negative and
          // m_p.i(10) holds.
          if ((m_p.b(TWO.h(KeySizeValue - 1)) >= 0) && m_p.i(10))
          {
            done = true;
            break;
          }
          // offset moves past the n + 1 values just used, so for 1024 bits the attempts start at
          // 2, 9, 16 and so on.
          offset = offset + n + 1;
          m_counter ++;
        }
      }
      //derive g
      ibp41fs ec = TWO;
      // em is derived from m_p, ibp41fs.hg and m_q once. The loop then tries ec = TWO and its
      // successors until m_G.b(ibp41fs.hg) is positive.
      ibp41fs em = m_p.h(ibp41fs.hg).f(m_q);
      while (ec.b(m_p.h(ibp41fs.hg)) < 0)
      {
        m_G = ec.b(em, m_p);
        if (m_G.b(ibp41fs.hg) > 0)
          break;
        else
          ec = ec.e(ibp41fs.hg);
      }
      // The private key m_x is 20 random bytes, redrawn until it passes the same range check
      // against ibp41fs.hf and m_q that k uses.
      byte[] xBytes = new byte[20];
      rand.GetBytes(xBytes);
      m_x = new ibp41fs(1, xBytes);
      while (!((m_x.b(ibp41fs.hf) > 0) && (m_x.b(m_q) < 0))) 
      { 
        rand.GetBytes(xBytes);
        m_x = new ibp41fs(1, xBytes);
      }
      m_y = m_G.b(m_x, m_p);
    }
    public override DSAParameters ExportParameters(bool includePrivateParameters)
    {
      // The first export on an instance with no parameters generates a whole new key set. That
      // generation loops until it succeeds, so the call can take noticeable time.
      if (m_G == null)
        parametryzuj();

      DSAParameters parms = new DSAParameters();
      parms.P = CryptoHelper.a(m_p);
      parms.Q = CryptoHelper.a(m_q);
      parms.G = CryptoHelper.a(m_G);
      parms.Y = CryptoHelper.a(m_y);
      // X is filled only on request, and it reflects whatever m_x holds, which may still be null
      // after a public-only import.
      if (includePrivateParameters)
        parms.X = CryptoHelper.a(m_x);

      return parms;
    }
    public override void ImportParameters(DSAParameters parameters)
    {
      ibp41fs p = null;
      ibp41fs q = null;
      // Import is refused when P, Q or G is missing, when P or Q gives zero from i(), or when
      // neither Y nor X is supplied.
      if ((parameters.P == null) || ((p = new ibp41fs(1, parameters.P)).i() == 0) ||
        (parameters.Q == null) || ((q = new ibp41fs(1, parameters.Q)).i() == 0) ||
        (parameters.G == null) || ((parameters.Y == null) && (parameters.X == null)))
        throw new CryptographicException("Specified DSA parameters are invalid.");
      
      // enforce FIPS 186-2 on sizing of p and q
      if (m_enforceFips && !CryptoHelper.a(LegalKeySizesValue, p.m())){
        CryptoHelper.a(LegalKeySizesValue);
      }
      m_p = p;
      m_q = q; 
      m_G = new ibp41fs(1, parameters.G); 
      // When Y or X is absent, m_y or m_x keeps its value from before this import rather than
      // being cleared.
      if (parameters.Y != null)
        m_y = new ibp41fs(1, parameters.Y); 
      if (parameters.X != null)
        m_x = new ibp41fs(1, parameters.X);
    }
    // Names as the callers use them.
    public byte[] a(byte[] rgbHash, string str) { return SignHash(rgbHash, str); }
    public bool a(byte[] rgbHash, string str, byte[] rgbSignature) { return VerifyHash(rgbHash, str, rgbSignature); }
    /// <summary>
    /// A null str is accepted as SHA-1. Any other name than "SHA1" or its OID throws, and the hash
    /// is then signed as given.
    /// </summary>
    public byte[] SignHash(byte[] rgbHash, string str)
    {
      if (rgbHash == null) 
        throw new ArgumentNullException("rgbHash"); 

      // SHA1.OID is "1.3.14.3.2.26" 
      if ((str != null) && (!str.Equals("SHA1") && !str.Equals("1.3.14.3.2.26") ))
        throw new CryptographicException("DSA signatures require SHA1.");
      return CreateSignature(rgbHash);
    }
    /// <summary>
    /// This applies the same algorithm-name rule as SignHash before delegating to VerifySignature.
    /// </summary>
    public bool VerifyHash(byte[] rgbHash, string str, byte[] rgbSignature)
    {
      if (rgbHash == null) 
        throw new ArgumentNullException("rgbHash"); 

      // SHA1.OID is "1.3.14.3.2.26" 
      if ((str != null) && (!str.Equals("SHA1") && !str.Equals("1.3.14.3.2.26") ))
        throw new CryptographicException("DSA signatures require SHA1.");
      return VerifySignature(rgbHash, rgbSignature);
    }
    public override bool VerifySignature(byte[] rgbHash, byte[] rgbSignature)
    {
      if (rgbHash == null) 
        throw new ArgumentNullException("rgbHash"); 
      if (rgbSignature == null) 
        throw new ArgumentNullException("rgbSignature"); 
      if (m_G == null) 
        throw new CryptographicException("DSA parameters not set.");
      // Any length other than 40 bytes is treated as a failed verification rather than an error.
      if (rgbSignature.Length != 40)
        return false;
      
      byte[] qR = new byte[20];
      System.Array.Copy(rgbSignature, 0, qR, 0, 20);
      byte[] qS = new byte[20];
      System.Array.Copy(rgbSignature, 20, qS, 0, 20);

      ibp41fs r = new ibp41fs(1, qR);
      ibp41fs s = new ibp41fs(1, qS);
      // r and s must each pass the range check against ibp41fs.hf and m_q, or the signature is
      // rejected before any computation.
      if (!((r.b(ibp41fs.hf) > 0) && (r.b(m_q) < 0)))
        return false;
      if (!((s.b(ibp41fs.hf) > 0) && (s.b(m_q) < 0)))
        return false;
      ibp41fs i_rgbHash = new ibp41fs(1, rgbHash);

      ibp41fs w = s.a(m_q);
      ibp41fs i_u1 = i_rgbHash.d(w).c(m_q);
      ibp41fs i_u2 = r.d(w).c(m_q);
      ibp41fs i_t1 = m_G.b(i_u1, m_p);
      ibp41fs i_t2 = m_y.b(i_u2, m_p);
      // The recomputed value is reduced with m_p and then with m_q, and the signature holds only
      // when it equals r.
      ibp41fs i_rgbHash2 = i_t1.d(i_t2).c(m_p).c(m_q);

      return i_rgbHash2.Equals(r);
    }
    public override string SignatureAlgorithm
    {
      get
        {
          return null;
        }
    }
    public override string KeyExchangeAlgorithm
    {
      get
        {
          return "http://www.w3.org/2000/09/xmldsig#dsa-sha1";
        }
    }
    ~ManagedDsa()
    {
      Dispose(false);
    }
    /// <summary>
    /// There is nothing to release here, so the finalizer's call has no effect.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
    }
    /// <summary>
    /// TWO must stay declared above TWO_POW_160, because static fields initialize in textual order
    /// and TWO_POW_160 is computed from TWO.
    /// </summary>
    private static ibp41fs TWO = ibp41fs.a(2L);
    private static ibp41fs TWO_POW_160 = TWO.h(160);
  }
  ///<exclude/>
  internal abstract class MaskGenerator 
  {
    public abstract byte[] GenerateMask(byte[] seed, int length);
  }
  /// <summary>
  /// MD4 over 64-byte blocks: input collects in buffer, Transform folds each full block into state,
  /// and HashFinal pads the message and writes out state.
  /// </summary>
  internal class Md4 : HashAlgorithm
  {
    private uint[] state = new uint[4];
    private byte[] buffer = new byte[64];
    /// <summary>
    /// Holds the 16 little-endian words decoded from the current block by Transform.
    /// </summary>
    private uint[] count = new uint[16];
    /// <summary>
    /// Number of bytes currently waiting in buffer, from 0 to 64. Transform resets it to 0.
    /// </summary>
    private int offset = 0;    
    private long totalLength = 0;
    public Md4()
    {
      HashSizeValue = 128;
      Initialize();
    }
    /// <summary>
    /// The buffer contents are not cleared here because offset 0 makes them unused.
    /// </summary>
    public override void Initialize()
    {
      totalLength = offset = 0;
      state[0] = 0x67452301;
      state[1] = 0xefcdab89;
      state[2] = 0x98badcfe;
      state[3] = 0x10325476;
    }
    protected override void HashCore(byte[] input, int offset, int length)
    {
      // Copies as much as fits into the buffer and transforms each time it fills. For example, 100
      // bytes into an empty buffer gives one Transform and leaves offset at 36.
      while (length > 0)
      {
        int cLength = Math.Min(length, 64 - this.offset);
        System.Array.Copy(input, offset, this.buffer, this.offset, cLength);
        length -= cLength;
        offset += cLength;
        this.totalLength += cLength;
        this.offset += cLength;

        if (this.offset == 64)
        {
          Transform();
        }
      }
    }
    protected override byte[] HashFinal()
    {
      /*
        *  The message is padded and the actual value of the remaining
        *  bits is filled-in in the following lines
      */
      buffer[offset++] = 0x80;
      // If the 0x80 marker pushed offset past 56, there is no room for the 8-byte length. The
      // block is zero-filled and transformed, and Transform's reset of offset makes the next loop
      // zero a whole new block.
      if (offset > 56)
      {
        for (; offset < 64; buffer[offset++] = 0) ;
        Transform();
      }
      for (; offset < 56; buffer[offset++] = 0) ;

      // The byte count becomes a bit count, written little-endian as two 4-byte halves into bytes
      // 56 to 63. For "abc" that is 24, so byte 56 is 0x18 and the rest are zero.
      totalLength *= 8;
      while (offset < 64)
      {
        buffer[offset++] = (byte) (totalLength);
        buffer[offset++] = (byte) (totalLength >> 8);
        buffer[offset++] = (byte) (totalLength >> 16);
        buffer[offset++] = (byte) (totalLength >> 24);
        totalLength >>= 32;
      }

      Transform();
      
      /*
        *  Once the transformation is completed, extract the state into the
        *  final buffer
      */

      HashValue = new byte[16];
      int s = 0, d = 0;
      while (s < 4)
      {
        HashValue[d++] = (byte) state[s];
        HashValue[d++] = (byte) (state[s] >> 8);
        HashValue[d++] = (byte) (state[s] >> 16);
        HashValue[d++] = (byte) (state[s] >> 24);
        // The state is zeroed as it is written out, so hashing another message depends on
        // Initialize running first.
        state[s] = 0;
        s++;
      }

      return HashValue;
    }
    private void Transform()
    {
      UInt32 a = state[0];
      UInt32 b = state[1];
      UInt32 c = state[2];
      UInt32 d = state[3];

      /*
        * Decode the current buffer that contains a 512-bit value
        * into 16 32-bit numbers.
      */
      for (int i = 0, j = 0; i < 16; i++)
      {
        // Each word takes four buffer bytes, least significant first.
        count[i] = (uint) ((buffer[j++] & 0xff) |
          ((buffer[j++] << 8) & 0xff00) |
          ((buffer[j++] << 16) & 0xff0000) |
          ((buffer[j++] << 24) & 0xff000000));
      }

      /*
        * Hash over the data using the MD4 algorithm
      */

      /* Round 1 */
      a += ((b & c) | (~b & d)) + count[0];
      a = (a << 3) | (a >> 29);
      d += ((a & b) | (~a & c)) + count[1];
      d = (d << 7) | (d >> 25);
      c += ((d & a) | (~d & b)) + count[2];
      c = (c << 11) | (c >> 21);
      b += ((c & d) | (~c & a)) + count[3];
      b = (b << 19) | (b >> 13);

      a += ((b & c) | (~b & d)) + count[4];
      a = (a << 3) | (a >> 29);
      d += ((a & b) | (~a & c)) + count[5];
      d = (d << 7) | (d >> 25);
      c += ((d & a) | (~d & b)) + count[6];
      c = (c << 11) | (c >> 21);
      b += ((c & d) | (~c & a)) + count[7];
      b = (b << 19) | (b >> 13);

      a += ((b & c) | (~b & d)) + count[8];
      a = (a << 3) | (a >> 29);
      d += ((a & b) | (~a & c)) + count[9];
      d = (d << 7) | (d >> 25);
      c += ((d & a) | (~d & b)) + count[10];
      c = (c << 11) | (c >> 21);
      b += ((c & d) | (~c & a)) + count[11];
      b = (b << 19) | (b >> 13);

      a += ((b & c) | (~b & d)) + count[12];
      a = (a << 3) | (a >> 29);
      d += ((a & b) | (~a & c)) + count[13];
      d = (d << 7) | (d >> 25);
      c += ((d & a) | (~d & b)) + count[14];
      c = (c << 11) | (c >> 21);
      b += ((c & d) | (~c & a)) + count[15];
      b = (b << 19) | (b >> 13);

      /* Round 2 */
      a += ((b & c) | (b & d) | (c & d)) + count[0] + 0x5a827999;
      a = (a << 3) | (a >> 29);
      d += ((a & b) | (a & c) | (b & c)) + count[4] + 0x5a827999;
      d = (d << 5) | (d >> 27);
      c += ((d & a) | (d & b) | (a & b)) + count[8] + 0x5a827999;
      c = (c << 9) | (c >> 23);
      b += ((c & d) | (c & a) | (d & a)) + count[12] + 0x5a827999;
      b = (b << 13) | (b >> 19);

      a += ((b & c) | (b & d) | (c & d)) + count[1] + 0x5a827999;
      a = (a << 3) | (a >> 29);
      d += ((a & b) | (a & c) | (b & c)) + count[5] + 0x5a827999;
      d = (d << 5) | (d >> 27);
      c += ((d & a) | (d & b) | (a & b)) + count[9] + 0x5a827999;
      c = (c << 9) | (c >> 23);
      b += ((c & d) | (c & a) | (d & a)) + count[13] + 0x5a827999;
      b = (b << 13) | (b >> 19);

      a += ((b & c) | (b & d) | (c & d)) + count[2] + 0x5a827999;
      a = (a << 3) | (a >> 29);
      d += ((a & b) | (a & c) | (b & c)) + count[6] + 0x5a827999;
      d = (d << 5) | (d >> 27);
      c += ((d & a) | (d & b) | (a & b)) + count[10] + 0x5a827999;
      c = (c << 9) | (c >> 23);
      b += ((c & d) | (c & a) | (d & a)) + count[14] + 0x5a827999;
      b = (b << 13) | (b >> 19);

      a += ((b & c) | (b & d) | (c & d)) + count[3] + 0x5a827999;
      a = (a << 3) | (a >> 29);
      d += ((a & b) | (a & c) | (b & c)) + count[7] + 0x5a827999;
      d = (d << 5) | (d >> 27);
      c += ((d & a) | (d & b) | (a & b)) + count[11] + 0x5a827999;
      c = (c << 9) | (c >> 23);
      b += ((c & d) | (c & a) | (d & a)) + count[15] + 0x5a827999;
      b = (b << 13) | (b >> 19);

      /* Round 3 */
      a += (b ^ c ^ d) + count[0] + 0x6ed9eba1;
      a = (a << 3) | (a >> 29);
      d += (a ^ b ^ c) + count[8] + 0x6ed9eba1;
      d = (d << 9) | (d >> 23);
      c += (d ^ a ^ b) + count[4] + 0x6ed9eba1;
      c = (c << 11) | (c >> 21);
      b += (c ^ d ^ a) + count[12] + 0x6ed9eba1;
      b = (b << 15) | (b >> 17);

      a += (b ^ c ^ d) + count[2] + 0x6ed9eba1;
      a = (a << 3) | (a >> 29);
      d += (a ^ b ^ c) + count[10] + 0x6ed9eba1;
      d = (d << 9) | (d >> 23);
      c += (d ^ a ^ b) + count[6] + 0x6ed9eba1;
      c = (c << 11) | (c >> 21);
      b += (c ^ d ^ a) + count[14] + 0x6ed9eba1;
      b = (b << 15) | (b >> 17);

      a += (b ^ c ^ d) + count[1] + 0x6ed9eba1;
      a = (a << 3) | (a >> 29);
      d += (a ^ b ^ c) + count[9] + 0x6ed9eba1;
      d = (d << 9) | (d >> 23);
      c += (d ^ a ^ b) + count[5] + 0x6ed9eba1;
      c = (c << 11) | (c >> 21);
      b += (c ^ d ^ a) + count[13] + 0x6ed9eba1;
      b = (b << 15) | (b >> 17);

      a += (b ^ c ^ d) + count[3] + 0x6ed9eba1;
      a = (a << 3) | (a >> 29);
      d += (a ^ b ^ c) + count[11] + 0x6ed9eba1;
      d = (d << 9) | (d >> 23);
      c += (d ^ a ^ b) + count[7] + 0x6ed9eba1;
      c = (c << 11) | (c >> 21);
      b += (c ^ d ^ a) + count[15] + 0x6ed9eba1;
      b = (b << 15) | (b >> 17);

      // The round results are added into the running state. Resetting offset here marks the buffer
      // as empty for both HashCore and HashFinal.
      state[0] += a;
      state[1] += b;
      state[2] += c;
      state[3] += d;
      offset = 0;
    }
  }
  #region class Md5Sha1
  /// <summary>
  /// Performs a Hash made of an MD5 value followed by a SHA1 value.
  /// </summary>
  internal class Md5Sha1 : HashAlgorithm {
    HashAlgorithm m_m, m_s;
    #region Constructors
    /// <summary>
    /// Constructor: Creates the required algorithms, ignoring any
    /// exceptions raised while doing so.
    /// </summary>
    public Md5Sha1() {
      
      // HashSizeValue doubles as the byte length of HashValue below: 16 MD5 bytes plus 20 SHA-1
      // bytes.
      HashSizeValue = 36;
      
      try {
        // Initialize the crypto algorithms
        Initialize();
      } catch (Exception) { }
    }
    #endregion
    #region HashAlgorithm Members
    /// <summary>
    /// See <see cref="System.Security.Cryptography.HashAlgorithm.HashCore"/>
    /// </summary>
    protected override void HashCore(byte[] array, int ibStart, int cbSize) {
      
      if(array == null) {
        throw new ArgumentNullException("data");
      }

      // The same range goes to both inner hashes. The output array is the input array, so the
      // bytes are left as they were.
      m_m.TransformBlock(array, ibStart, cbSize, array, ibStart);
      m_s.TransformBlock(array, ibStart, cbSize, array, ibStart);
    }
    /// <summary>
    /// See <see cref="System.Security.Cryptography.HashAlgorithm.HashFinal"/>
    /// </summary>
    protected override byte[] HashFinal() {
      byte[] emptyArray = new byte[0];
      // Both inner hashes are finished with an empty final block, since all data already went
      // through HashCore.
      m_m.TransformFinalBlock(emptyArray, 0, emptyArray.Length);
      m_s.TransformFinalBlock(emptyArray, 0, emptyArray.Length);

      byte[] m = CryptoHelper.a(m_m);
      byte[] s = CryptoHelper.a(m_s);

      HashValue = new byte[HashSizeValue];

      System.Array.Copy(m, 0, HashValue, 0, m.Length);
      System.Array.Copy(s, 0, HashValue, m.Length, s.Length);

      return HashValue;
    }
    /// <summary>
    /// See <see cref="System.Security.Cryptography.HashAlgorithm.Initialize"/>
    /// </summary>
    public override void Initialize() {
      // New MD5 and SHA-1 instances replace the old ones, so Initialize discards any partial
      // message.
      m_m = HashAlgorithm.Create("MD5");
      m_s = HashAlgorithm.Create("SHA1");
    }
    #endregion
  }
  #endregion
  /// <summary>
  /// Derives keys and IVs from a password and salt in the PKCS#12 manner.
  /// </summary>
  internal class Pkcs12KeyGenerator {
    /// <summary>
    /// Sets the hash algorithm used for the derivation.
    /// </summary>
    public void SetHashAlgorithm(string hashAlgorithm){m_hashAlg = hashAlgorithm;}
    // Names as the callers use them.
    public void b(string hashAlgorithm){SetHashAlgorithm(hashAlgorithm);}
    public void a(string password){SetPassword(password);}
    public void a(byte[] salt){SetSalt(salt);}
    public byte[] a(int iterations, int length){return DeriveKey(iterations, length);}
    public byte[] b(int iterations, int length){return DeriveIV(iterations, length);}
    /// <summary>
    /// Sets the user password used for the derivation.
    /// </summary>
    public void SetPassword(string password){m_password = password;}
    /// <summary>
    /// Sets the salt used for the derivation.
    /// </summary>
    public void SetSalt(byte[] salt){m_salt = salt;}
    /// <summary>
    /// Derives key material.
    /// </summary>
    /// <param name="iterations">
    /// Hash iterations
    /// </param>
    /// <param name="length">
    /// Required bytes
    /// </param>
    public byte[] DeriveKey(int iterations, int length){
      // Every diversifier byte is 0x01 for key material and 0x02 for IVs, which is the only
      // difference between DeriveKey and DeriveIV.
      byte[] diversifier = new byte[64];
      for (int i=0;i<64;i++){diversifier[i] = 0x01;}
      return Derive(iterations, diversifier, length);
    }
    /// <summary>
    /// Derives initialization vector material.
    /// </summary>
    /// <param name="iterations">
    /// Hash iterations
    /// </param>
    /// <param name="length">
    /// Required bytes
    /// </param>
    public byte[] DeriveIV(int iterations, int length){
      byte[] diversifier = new byte[64];
      for (int i=0;i<64;i++){diversifier[i] = 0x02;}
      return Derive(iterations, diversifier, length);
    }
    private byte[] Derive(int iterations, byte[] diversifier, int length){
      HashAlgorithm hash = HashAlgorithm.Create(m_hashAlg);
      int hashLength = hash.HashSize / 8;
      byte[] salt = null;

      if(m_salt==null || m_salt.Length==0)
        salt = ibp41d4.b;
      else {
        // The salt is repeated to the next multiple of 64 bytes. An 8-byte salt becomes 64 bytes
        // holding it eight times, and a 70-byte salt becomes 128 bytes.
        salt = new byte[64 * (int)System.Math.Ceiling(m_salt.Length/64.0)];
        for (int i = 0; i < salt.Length; i++) { salt[i] = m_salt[i % m_salt.Length]; }
      }
      
      byte[] password = null;
      byte[] passwordBytes = GetPasswordBytes();
      // An empty password falls back to ibp41d4.b; otherwise it is repeated to a multiple of 64
      // bytes, just as the salt is.
      if(passwordBytes == null || passwordBytes.Length == 0)
        password = ibp41d4.b;
      else {
        password = new byte[64 * (int)System.Math.Ceiling(passwordBytes.Length/64.0)];
        for (int i = 0; i < password.Length; i++) { password[i] = passwordBytes[i % passwordBytes.Length]; }
      }

      ByteBuffer buffer = new ByteBuffer();
      buffer.e(salt);
      buffer.e(password);
      byte[] input = buffer.f();

      // Each block yields one digest. With MD5's 16-byte hash, asking for 24 bytes runs 2 blocks
      // and collects 32 bytes.
      int blocks = (int)Math.Ceiling((double)length / (double)hashLength);

      byte[] result = ibp41d4.b;

      for (int i = 0; i < blocks; i++)
        {
        hash.Initialize();
        hash.TransformBlock(diversifier, 0, diversifier.Length, diversifier, 0);
        hash.TransformFinalBlock(input, 0, input.Length);
        byte[] block = CryptoHelper.a(hash);
        // After the diversifier and input are hashed, block is rehashed iterations − 1 more times,
        // so an iterations value of 1 or less skips this loop.
        for (int j = 1; j < iterations; j++){
          hash.Initialize ();
          block = hash.ComputeHash (block);
          }
        byte[] expanded = new byte[64];
        for (int j = 0; j < expanded.Length; j++){
          expanded[j] = block[j % block.Length];
        }

        // Each 64-byte chunk of input has expanded plus 1 added into it as a big-endian number,
        // with the carry moving from byte 63 toward byte 0 and any final carry dropped. This
        // changes input for the next block.
        for (int j = 0; j < (input.Length / 64); j++){
          int xorIn = 1;
          for (int k = 63; k >= 0; k--)
            {
            xorIn += input[j * 64 + k] + expanded[k];

            input[j * 64 + k] = (byte) xorIn;
            xorIn >>= 8;
            }
          }
          // The block's bytes are appended to those gathered from earlier passes.
          byte[] previous = TextUtil.h(result);

          result = new byte[previous.Length + block.Length];

          System.Array.Copy (previous, 0, result, 0, previous.Length);
          System.Array.Copy (block, 0, result, previous.Length, block.Length);
        }

        buffer = new ByteBuffer();
        buffer.e(result);
        return buffer.b(0,length);
      }

      /// <summary>
      /// Returns the user-defined password as null-terminated big-endian Unicode
      /// </summary>
      private byte[] GetPasswordBytes() {
          // An empty password gives ibp41d4.b. Otherwise there is one extra 2-byte slot that stays
          // zero, so "ab" yields 6 bytes: 00 61 00 62 00 00.
          if (m_password.Length == 0){
              return ibp41d4.b;
          }
          byte[] passwordBytes = new byte[(m_password.Length + 1) * 2];
          System.Text.Encoding.BigEndianUnicode.GetBytes(m_password, 0, m_password.Length, passwordBytes, 0);
          return passwordBytes;
      }


      /// <summary>
      /// HashAlgorithm used in the derivation.
      ///</summary>
      private string m_hashAlg = "MD5";

      /// <summary>
      /// User-defined Password.
      ///</summary>
      private string m_password = "";

      /// <summary>
      /// Salt bytes. 
      ///</summary>
      private byte[] m_salt = new byte[0];
      }
  internal class Mgf1MaskGenerator : MaskGenerator
  {
    private string m_hashName;
    public Mgf1MaskGenerator() { m_hashName="SHA1"; }
    public byte[] dl(byte[] seed, int length) { return GenerateMask(seed, length); }
    /// <summary>
    /// Builds the mask from digests of seed followed by a 4-byte big-endian counter, starting at 0,
    /// until length bytes are written.
    /// </summary>
    public override byte[] GenerateMask(byte[] seed, int length)
    {
      if ( seed == null )
        throw new ArgumentNullException("rgbSeed");
      // A length of 0 returns an empty array without hashing.
      if ( length < 0 )
        throw new ArgumentOutOfRangeException("Argument cannot be neagtive (cbReturn).");

      byte[] mask = new byte[length];

      HashAlgorithm hash = HashAlgorithm.Create(m_hashName);
      byte[] counterBytes = new byte[4];
      int hashLength = CryptoHelper.b(hash);
      int counter = 0;
      int written = 0;

      while(written < length)
      {
        /* Convert the counter value into four bytes */
        counterBytes[0] = (byte)(counter >> 24);
        counterBytes[1] = (byte)(counter >> 16);
        counterBytes[2] = (byte)(counter >> 8);
        counterBytes[3] = (byte)(counter);
        
        hash.TransformBlock(seed, 0, seed.Length, null, 0);
        hash.TransformFinalBlock(counterBytes, 0, 4);
        byte[] digest = CryptoHelper.a(hash);
        // A full digest is copied while it fits, and only the remaining tail is copied otherwise.
        // With a 20-byte hashLength and length 50, counters 0 and 1 fill 40 bytes and counter 2
        // supplies the last 10.
        if(hashLength <= length - written)
          System.Array.Copy(digest, 0, mask, written, hashLength);
        else
          System.Array.Copy(digest, 0, mask, written, length - written);

        // The hash is reset so that the next counter value is hashed with the seed from a fresh
        // start.
        hash.Initialize();
        counter ++;
        written += hashLength;
      }
      return mask;
    }
  }
}
