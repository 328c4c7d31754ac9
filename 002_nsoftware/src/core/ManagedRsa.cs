/*
 * Implements RSA in managed code on top of the big-number type ibp41fs, keeping the key in eight
 * ibp41fs fields. ExportParameters fills those fields by generating a key when none is set, and
 * ImportParameters fills them from an RSAParameters value. The padding methods size their blocks
 * as (modulus.j() + 7) / 8 bytes. Encryption and signature checking build or read a block through
 * ApplyPublicKey; decryption and signing go through ApplyPrivateKey. Hash names map to a prefix
 * table whose last byte also serves as the required hash length.
 */
namespace nsoftware.core {
    using System;
    using System.Security.Cryptography;

    internal class ManagedRsa : RSA {
        /// <summary>
        /// Compared byte for byte by c with the first 20 bytes of the unmasked block; any
        /// difference makes decoding fail.
        /// </summary>
        private static byte[] emptyHash = {
                    0xda, 0x39, 0xa3, 0xee, 0x5e, 0x6b, 0x4b, 0x0d, 0x32, 0x55, 0xbf, 0xef, 0x95, 0x60, 0x18, 0x90,
                    0xaf, 0xd8, 0x07, 0x09};

        /// <summary>
        /// Each prefix table is written in front of the hash by SignHash and checked by VerifyHash,
        /// and its last byte is read as the hash length both methods require.
        /// </summary>
        private static byte[] md5Prefix = {
                                           0x30, 0x20, 0x30, 0x0c, 0x06, 0x08, 0x2a, 0x86, 0x48, 0x86, 0xf7, 0x0d, 0x02, 0x05, 0x05, 0x00, 0x04, 0x10};

        private static byte[] sha1Prefix = {
                                           0x30, 0x21, 0x30, 0x09, 0x06, 0x05, 0x2b, 0x0e, 0x03, 0x02, 0x1a, 0x05, 0x00, 0x04, 0x14};

        private static byte[] sha256Prefix = {
                                          0x30, 0x31, 0x30, 0x0d, 0x06, 0x09, 0x60, 0x86, 0x48, 0x01, 0x65, 0x03, 0x04, 0x02, 0x01, 0x05, 0x00, 0x04, 0x20};

        private static byte[] sha384Prefix = {
                                          0x30, 0x41, 0x30, 0x0d, 0x06, 0x09, 0x60, 0x86, 0x48, 0x01, 0x65, 0x03, 0x04, 0x02, 0x02, 0x05, 0x00, 0x04, 0x30};

        private static byte[] sha512Prefix = {
                                          0x30, 0x51, 0x30, 0x0d, 0x06, 0x09, 0x60, 0x86, 0x48, 0x01, 0x65, 0x03, 0x04, 0x02, 0x03, 0x05, 0x00, 0x04, 0x40};

        /// <summary>
        /// A one-byte table that selects the branch of SignHash and VerifyHash where no prefix is
        /// written; its byte serves only as the required hash length. It is matched by reference,
        /// so only this array selects that branch.
        /// </summary>
        private static byte[] md5Sha1Marker = new byte[] {0x24};

        /// <summary>
        /// Matching is case-insensitive through ToUpper; a null name falls back to the SHA1 table,
        /// and an unknown name throws.
        /// </summary>
        private static byte[] GetDigestPrefix(string hashName) {
            if (hashName != null) hashName = hashName.ToUpper();
            if ((hashName == null) || hashName.Equals("SHA1")) return sha1Prefix;
            if (hashName.Equals("MD5")) return md5Prefix;
            if (hashName.Equals("SHA256")) return sha256Prefix;
            if (hashName.Equals("SHA384")) return sha384Prefix;
            if (hashName.Equals("SHA512")) return sha512Prefix;
            if (hashName.Equals("MD5SHA1")) return md5Sha1Marker;
            throw new CryptographicException("Unsupported hash.");
        }

        private ibp41fs modulus = null;

        private ibp41fs exponent = null;

        private ibp41fs privateExponent = null;

        private ibp41fs primeP = null;

        private ibp41fs primeQ = null;

        private ibp41fs inverseQ = null;

        private ibp41fs exponentP = null;

        private ibp41fs exponentQ = null;

        /// <summary>
        /// When true, ImportParameters passes newModulus.m() and LegalKeySizesValue to
        /// CryptoHelper.a.
        /// </summary>
        private bool checkKeySize = false;

        /// <summary>
        /// Declares key sizes from 384 to 16384 in steps of 8 and defaults KeySizeValue to 1024,
        /// which ExportParameters uses as its target when it has to generate a key.
        /// </summary>
        public ManagedRsa(bool checkKeySize) {
            this.checkKeySize = checkKeySize;
            LegalKeySizesValue = new KeySizes[] {
                                                  new KeySizes(384, 16384, 8)};
            KeySizeValue = 1024;
        }

        /// <summary>
        /// The data is wrapped as an ibp41fs and run through b with exponent and modulus. The bytes
        /// from l are returned without padding to block size, so callers left-pad them.
        /// </summary>
        private byte[] ApplyPublicKey(byte[] data) {
            if ((modulus == null) || (exponent == null))
                throw new CryptographicException("RSA parameters not set (public key data missing).");
            ibp41fs message = new ibp41fs(1, data);
            return message.b(exponent, modulus).l();
        }

        /// <summary>
        /// Accepts either privateExponent with modulus or primeP, primeQ and inverseQ, and the
        /// first pair wins when both are set. The second path also reads exponentP and exponentQ,
        /// which ImportParameters and ExportParameters fill alongside the primes.
        /// </summary>
        private byte[] ApplyPrivateKey(byte[] data) {
            if (!((privateExponent != null) && (modulus != null)) &&
                           !((primeP != null) && (primeQ != null) && (inverseQ != null)))
                throw new CryptographicException("RSA parameters not set (private key data missing).");
            ibp41fs value = new ibp41fs(1, data);
            byte[] output = null;
            if ((privateExponent != null) && (modulus != null))
                output = value.b(privateExponent, modulus).l();
            else {
                // Works per prime: m1 from exponentP and primeP, m2 from exponentQ and primeQ. The
                // steps below then combine them with inverseQ, primeP and primeQ into one value.
                ibp41fs m1 = value.b(exponentP, primeP);
                ibp41fs m2 = value.b(exponentQ, primeQ);
                ibp41fs difference = m1.h(m2);
                ibp41fs product = difference.d(inverseQ);
                ibp41fs factor = product.c(primeP);
                ibp41fs term = primeQ.d(factor);
                ibp41fs result = m2.e(term);
                output = result.l();
            }
            // Only one leading zero byte is dropped; c, SignHash and VerifyHash left-pad the
            // result back to full size where they need it.
            if (output[0] == 0) {
                byte[] message = new byte[output.Length - 1];
                Array.Copy(output, 1, message, 0, message.Length);
                output = message;
            }
            return output;
        }

        /// <summary>
        /// Decodes a block with a 20-byte masked seed. After the private-key step, the block is
        /// left-padded to size, so bytes 1–20 hold the seed and bytes 21 onward the rest. The seed
        /// is unmasked with mgf.dl over the rest, and then the rest with mgf.dl over the seed.
        /// </summary>
        internal byte[] c(byte[] rgb) {
            if (rgb == null)
                throw new ArgumentNullException("rgb");
            if (modulus == null)
                throw new CryptographicException("RSA parameters not set.");
            int size = (modulus.j() + 7) / 8;
            // 42 is 2 × 20 + 2: the leading byte, the seed, the 20 check bytes and the one byte
            // that must equal 1.
            if (size < 42)
                throw new CryptographicException("RSA key too short.");
            byte[] message = ApplyPrivateKey(rgb);
            if (message.Length > size)
                throw new CryptographicException("Invalid cipher text length.");
            byte[] shorterMessage = new byte[size];
            Array.Copy(message, 0, shorterMessage, size - message.Length,
                                            message.Length);
            Mgf1MaskGenerator mgf = new Mgf1MaskGenerator();
            byte[] part = new byte[(size - 20) - 1];
            Array.Copy(shorterMessage, 20 + 1, part, 0, (size - 20) - 1);
            byte[] first = mgf.dl(part, 20);
            byte[] second = new byte[20];
            for (int i = 0; i < 20; i++)
                second[i] = (byte)(shorterMessage[i + 1] ^ first[i]);
            byte[] third = mgf.dl(second, part.Length);
            for (int i = 0; i < part.Length; i++)
                part[i] ^= third[i];
            // Each check is ORed into fourth instead of returning early, so byte 0, the 20 check
            // bytes and the marker byte are all examined before one exception.
            int fourth = shorterMessage[0];
            for (int i = 0; i < 20; i++)
                fourth |= part[i] ^ emptyHash[i];
            // Skips zero bytes after the check bytes, and the loop stops at the last byte of part,
            // so j stays in range. Example: size 128 gives a part of 107 bytes, and zeros at 20–49
            // followed by 1 at 50 return the 56 bytes from 51 on.
            int j = 20;
            for (; j < size - 20 - 2; j++)
                if (part[j] != 0) break;
            fourth |= part[j] ^ 1;
            if (fourth != 0)
                throw new CryptographicException("Invalid cipher text length.");
            j += 1;
            byte[] output = new byte[part.Length - j];
            Array.Copy(part, j, output, 0, part.Length - j);
            return output;
        }

        /// <summary>
        /// message[0] is the first byte ApplyPrivateKey returns, and any value above 2 is rejected
        /// before the padding is scanned.
        /// </summary>
        internal byte[] d(byte[] rgb) {
            if (rgb == null)
                throw new ArgumentNullException("rgb");
            if (modulus == null)
                throw new CryptographicException("RSA parameters not set.");
            int size = (modulus.j() + 7) / 8;
            if (size < 11) throw new CryptographicException("RSA key too short to decrypt message.");
            byte[] message = ApplyPrivateKey(rgb);
            if (message.Length > size)
                throw new CryptographicException("Invalid cipher text length.");
            if (message[0] > 2) {
                string exception = "Invalid cipher text. The data may not have been" +
                    " encrypted with the public key corresponding to the specified" +
                    " private key data.";
                throw new CryptographicException(exception);
            }
            // Finds the first zero after index 0, and at least 8 padding bytes must precede it (i
            // of 9 or more). Example: [2, eight nonzero bytes, 0, data…] gives i = 9 and returns
            // everything from index 10.
            int i = 1;
            while ((i < message.Length) && (message[i] != 0)) i += 1;
            if (i < 9)
                throw new CryptographicException("Inadequate amount of padding in" +
                                                                                    " encrypted message.");
            if (i == message.Length)
                throw new CryptographicException("No delimiter between padding and" +
                "" +
                                                 " encrypted data found.");
            byte[] output = new byte[message.Length - i - 1];
            Array.Copy(message, i + 1, output, 0, output.Length);
            return output;
        }

        /// <summary>
        /// true selects c, with its 20-byte seeded padding; false selects d.
        /// </summary>
        public byte[] a(byte[] rgb, bool useOaep) {
            if (useOaep)
                return this.c(rgb);
            else return d(rgb);
        }

        /// <summary>
        /// The RSA base override decrypts with d, never c.
        /// </summary>
        public override byte[] DecryptValue(byte[] rgb) {
            return this.d(rgb);
        }

        /// <summary>
        /// Builds [0, 2, random nonzero bytes, 0, rgb] of size bytes and applies the public key.
        /// Example: size 128 and 100 data bytes give 25 random bytes at 2–26, the zero left at 27
        /// and data at 28–127. The size − 11 limit keeps at least 8 random bytes.
        /// </summary>
        internal byte[] a(byte[] rgb, RandomNumberGenerator random) {
            if (rgb == null)
                throw new ArgumentNullException("rgb");
            if (modulus == null)
                throw new CryptographicException("RSA parameters not set.");
            int size = (modulus.j() + 7) / 8;
            if (rgb.Length > size - 11) throw new CryptographicException("Message too long.");
            byte[] input = new byte[size];
            input[1] = 2;
            byte[] message = new byte[(size - rgb.Length) - 3];
            random.GetNonZeroBytes(message);
            Array.Copy(message, 0, input, 2, message.Length);
            Array.Copy(rgb, 0, input, size - rgb.Length, rgb.Length);
            return ApplyPublicKey(input);
        }

        public override byte[] EncryptValue(byte[] rgb) {
            // Draws padding bytes from a new RNGCryptoServiceProvider on each call.
            return this.a(rgb, new RNGCryptoServiceProvider());
        }

        public override RSAParameters ExportParameters(
                                         bool includePrivateParameters) {
            // A key is generated only when no modulus is set. The first export therefore creates
            // and stores it, and later exports and every other operation reuse it.
            if (modulus == null) {
                exponent = new ibp41fs("65537");
                System.Random random = new SecureRandom();
                primeP = new ibp41fs(KeySizeValue / 2, 100, random);
                primeQ = new ibp41fs(KeySizeValue / 2, 100, random);
                modulus = primeP.d(primeQ);
                // Redraws primeQ until modulus.j() equals KeySizeValue. When primeP.b(primeQ) is
                // negative, primeQ first replaces primeP.
                while (!(modulus.j() == KeySizeValue)) {
                    if (primeP.b(primeQ) < 0)
                        primeP = primeQ;
                    primeQ = new ibp41fs(KeySizeValue / 2, 100, random);
                    modulus = primeP.d(primeQ);
                }
                // The remaining fields come from the primes and exponent through h, d and a on
                // ibp41fs, and they supply both branches of ApplyPrivateKey.
                ibp41fs pMinusOne = primeP.h(ibp41fs.hg);
                ibp41fs qMinusOne = primeQ.h(ibp41fs.hg);
                ibp41fs phi = pMinusOne.d(qMinusOne);
                privateExponent = exponent.a(phi);
                exponentP = exponent.a(pMinusOne);
                exponentQ = exponent.a(qMinusOne);
                inverseQ = primeQ.a(primeP);
            }
            RSAParameters parameters = new RSAParameters();
            // Modulus and exponent are exported on every call; the six private values only when
            // includePrivateParameters is true.
            parameters.Modulus = CryptoHelper.a(modulus);
            parameters.Exponent = CryptoHelper.a(exponent);
            if (includePrivateParameters) {
                parameters.P = CryptoHelper.a(primeP);
                parameters.Q = CryptoHelper.a(primeQ);
                parameters.DP = CryptoHelper.a(exponentP);
                parameters.DQ = CryptoHelper.a(exponentQ);
                parameters.InverseQ = CryptoHelper.a(inverseQ);
                parameters.D = CryptoHelper.a(privateExponent);
            }
            return parameters;
        }

        /// <summary>
        /// Each check that throws here does so before any field is written. After the checks,
        /// modulus, exponent and privateExponent are replaced together, with null for whichever was
        /// not supplied.
        /// </summary>
        public override void ImportParameters(RSAParameters parameters) {
            ibp41fs newModulus = null;
            ibp41fs newExponent = null;
            ibp41fs newPrivateExponent = null;
            if (parameters.Modulus == null)
                throw new CryptographicException("Missing RSA parameter:" +
                                                                                " Modulus.");
            newModulus = new ibp41fs(1, parameters.Modulus);
            if (newModulus.Equals(ibp41fs.hf))
                throw new CryptographicException("Invalid RSA parameter: Modulus" +
                "" +
                                                 " cannot be zero.");
            if ((parameters.Exponent == null) && (parameters.D == null))
                throw new CryptographicException("Missing RSA parameters: Public" +
                "" +
                                                 " or Private exponent must be present.");
            if (parameters.Exponent != null) {
                newExponent = new ibp41fs(1, parameters.Exponent);
                if (newExponent.Equals(ibp41fs.hf))
                    throw new CryptographicException("Invalid RSA parameter:" +
                                                                                        " Exponent cannot be zero.");
            }
            if (parameters.D != null) {
                newPrivateExponent = new ibp41fs(1, parameters.D);
                if (newPrivateExponent.Equals(ibp41fs.hf))
                    throw new CryptographicException("Invalid RSA paramete: D" +
                                                                                " cannot be zero.");
            }
            if ((checkKeySize) && (!CryptoHelper.a(LegalKeySizesValue, newModulus.m())))
                CryptoHelper.a(LegalKeySizesValue);
            modulus = newModulus;
            exponent = newExponent;
            privateExponent = newPrivateExponent;
            // primeP and primeQ are overwritten only when supplied, so earlier values stay
            // otherwise. Missing DP, DQ and InverseQ are derived through a when privateExponent
            // and the primes they need are present.
            if (parameters.P != null)
                primeP = new ibp41fs(1, parameters.P);
            if (parameters.Q != null)
                primeQ = new ibp41fs(1, parameters.Q);
            if (parameters.DP != null)
                exponentP = new ibp41fs(1, parameters.DP);
            else {
                if ((privateExponent != null) && (primeP != null))
                    exponentP = privateExponent.a(primeP);
            }
            if (parameters.DQ != null)
                exponentQ = new ibp41fs(1, parameters.DQ);
            else {
                if ((privateExponent != null) && (primeQ != null))
                    exponentQ = privateExponent.a(primeQ);
            }
            if (parameters.InverseQ != null)
                inverseQ = new ibp41fs(1, parameters.InverseQ);
            else {
                if ((primeP != null) && (primeQ != null))
                    inverseQ = primeQ.a(primeP);
            }
        }

        /// <summary>
        /// Builds [0, 1, 0xff…, 0, prefix, hash] of size bytes and applies the private key. The 11
        /// spare bytes in the length check cover the two leading bytes, the separator and at least
        /// eight 0xff bytes.
        /// </summary>
        private byte[] SignHash(byte[] rgbHash, byte[] prefix) {
            if (rgbHash == null)
                throw new ArgumentNullException("rgbHash");
            // The last byte of the prefix is the required hash length, for the marker table as
            // well.
            if (rgbHash.Length != prefix[prefix.Length - 1])
                throw new CryptographicException("Hash size invalid.");
            if (modulus == null)
                throw new CryptographicException("RSA parameters not set.");
            int size = (modulus.j() + 7) / 8;
            if (size < prefix.Length + rgbHash.Length + 11)
                throw new CryptographicException("RSA key too short to sign" +
                                                " message.");
            byte[] output = new byte[size];
            output[1] = 1;
            // Example: size 128 with the 15-byte SHA1 prefix and a 20-byte hash gives n = 93. That
            // puts 0xff at 2–91, leaves zero at 92, the prefix at 93–107 and the hash at 108–127.
            if (prefix != md5Sha1Marker) {
                int n = (size - prefix.Length) - rgbHash.Length;
                for (int i = 2; i < n - 1; i++)
                    output[i] = 0xff;
                Array.Copy(prefix, 0, output, n, prefix.Length);
                Array.Copy(rgbHash, 0, output, n + prefix.Length, rgbHash.Length);
            }
            else {
                // No prefix is written: 0xff fills indexes 2 to m + 1, index m + 2 stays zero and
                // the hash fills the last bytes.
                int m = (size - rgbHash.Length) - 3;
                for (int i = 2; i < m + 2; i++)
                    output[i] = 0xff;
                Array.Copy(rgbHash, 0, output, m + 3, rgbHash.Length);
            }
            byte[] input = ApplyPrivateKey(output);
            // The private-key result can be shorter than size, so it is left-padded with zeros to
            // a fixed-length signature.
            if (input.Length < size) {
                byte[] signature = new byte[size];
                Array.Copy(input, 0, signature, size - input.Length,
                                      input.Length);
                input = signature;
            }
            return input;
        }

        public byte[] a(byte[] rgbHash, string hashName) {
            return this.SignHash(rgbHash, GetDigestPrefix(hashName));
        }

        /// <summary>
        /// Recovers the block with the public key, left-pads it to size and checks the same layout
        /// SignHash writes, returning false at the first mismatch; only argument and size problems
        /// throw.
        /// </summary>
        private bool VerifyHash(byte[] rgbHash, byte[] prefix, byte[] rgbSignature) {
            if (rgbHash == null)
                throw new ArgumentNullException("rgbHash");
            if (rgbSignature == null)
                throw new ArgumentNullException("rgbSignature");
            if (rgbHash.Length != prefix[prefix.Length - 1])
                throw new CryptographicException("Invalid hash size.");
            if (modulus == null)
                throw new CryptographicException("RSA parameters not set.");
            int size = (modulus.j() + 7) / 8;
            if (size < prefix.Length + rgbHash.Length + 11)
                throw new CryptographicException("RSA key too short to decrypt" +
                                                " message.");
            byte[] message = ApplyPublicKey(rgbSignature);
            if (message.Length < size) {
                byte[] encryptedMessage = new byte[size];
                Array.Copy(message, 0, encryptedMessage, size - message.Length,
                                      message.Length);
                message = encryptedMessage;
            }
            if ((message[0] != 0) || (message[1] != 1)) return false;
            // i is the separator index. With the SHA1 example from SignHash (size 128), i = 92, so
            // 0xff is expected at 2–91, zero at 92, the prefix at 93–107 and the hash at 108–127.
            int i = (size - prefix.Length) - rgbHash.Length - 1;
            for (int j = 2; j < i; j++)
                if (message[j] != 0xff) return false;
            // In the marker branch the separator byte is skipped without a check, and adding the
            // one-byte prefix length moves i to size − hash length.
            if (prefix != md5Sha1Marker) {
                if (message[i++] != 0)
                    return false;
                for (int j = 0; j < prefix.Length; j++)
                    if (message[i + j] != prefix[j]) return false;
            }
            else i += 1;
            i = i + prefix.Length;
            for (int j = 0; j < rgbHash.Length; j++, i++)
                if (message[i] != rgbHash[j]) return false;
            return true;
        }

        public bool a(byte[] rgbHash, string hashName, byte[] rgbSignature) {
            return this.VerifyHash(rgbHash, GetDigestPrefix(hashName), rgbSignature);
        }

        public override string SignatureAlgorithm {
            get { return "RSA-PKCS1-KeyEx"; }
        }

        public override string KeyExchangeAlgorithm {
            get { return "http://www.w3.org/2000/09/xmldsig#rsa-sha1"; }
        }

        /// <summary>
        /// Dispose(bool) does nothing, so neither finalization nor disposal clears the key fields.
        /// </summary>
        ~ManagedRsa() {
            Dispose(false);
        }

        protected override void Dispose(bool disposing) {
        }

        /// <summary>
        /// Supplies the random source for the ibp41fs constructor calls in ExportParameters,
        /// drawing every value from RNGCryptoServiceProvider bytes instead of the base Random
        /// sequence.
        /// </summary>
        private sealed class SecureRandom : System.Random {
            private readonly RNGCryptoServiceProvider generator = new RNGCryptoServiceProvider();

            protected override double Sample() {
                byte[] buffer = new byte[8];
                generator.GetBytes(buffer);
                // Shifting 64 random bits right by 11 keeps 53 of them, and scaling by 2^-53
                // yields a double in [0, 1).
                return (BitConverter.ToUInt64(buffer, 0) >> 11) * (1.0 / (1UL << 53));
            }

            public override int Next() {
                // Because Sample stays below 1, the result runs from 0 to Int32.MaxValue − 1.
                return (int)(Sample() * Int32.MaxValue);
            }

            public override int Next(int maxValue) {
                return (int)(Sample() * maxValue);
            }

            public override int Next(int minValue, int maxValue) {
                // The long arithmetic keeps maxValue − minValue from overflowing. For example,
                // Int32.MinValue and Int32.MaxValue give a range of 4294967295.
                return (int)(minValue + (long)(Sample() * ((long)maxValue - minValue)));
            }

            public override void NextBytes(byte[] buffer) {
                generator.GetBytes(buffer);
            }
        }
    }
}
