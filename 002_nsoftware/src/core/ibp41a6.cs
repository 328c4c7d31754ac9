/*
 * Derives key and IV bytes from a password and salt by chained hashing, using MD5 unless hashName
 * is changed. The setters b and a store the password and salt. The instance a asks the static a
 * for as many bytes as key and iv hold together, then splits that one stream, key first and iv
 * after. Each round hashes the previous round's digest with the password and salt, rehashes the
 * result iterations minus one times, and appends it to the output.
 */
namespace nsoftware.core {
    using System;
    using System.Security.Cryptography;

    internal class ibp41a6 {
        private string hashName = "MD5";

        private string password = "";

        private byte[] salt = new byte[0];

        public ibp41a6() {
        }

        public void b(string value) {
            password = value;
        }

        public void a(byte[] value) {
            salt = value;
        }

        /// <summary>
        /// Key and iv are filled in place, and a null one is skipped and takes no bytes. For
        /// example, with MD5 a 24-byte key and an 8-byte iv need 32 bytes, which takes two 16-byte
        /// rounds: the key gets bytes 0 to 23 and the iv gets 24 to 31.
        /// </summary>
        public void a(int iterations, byte[] key, byte[] iv, bool passwordFirst) {
            int length = 0;

            if (key != null) {
                length += key.Length;
            }

            if (iv != null) {
                length += iv.Length;
            }

            byte[] output = a(iterations, hashName, password, salt, length, passwordFirst);

            int offset = 0;

            if (key != null) {
                System.Array.Copy(output, offset, key, 0, key.Length);
                offset += key.Length;
            }

            if (iv != null) {
                System.Array.Copy(output, offset, iv, 0, iv.Length);
                offset += iv.Length;
            }
        }

        public static byte[] a(int iterations, string hashName, string password,
                                                  byte[] salt, int length, bool passwordFirst) {
            HashAlgorithm hash = HashAlgorithm.Create(hashName);
            byte[] pass = Empty;

            if ((password != null) && (password.Length > 0)) {
                pass = ToBytes(password);
            }

            if (salt == null) {
                salt = Empty;
            }

            byte[] output = new byte[length];

            byte[] digest = Empty;

            int offset = 0;
            int outputOffset = 0;
            while (outputOffset < length) {
                hash.Initialize();
                // The digest is empty in the first round. passwordFirst only decides whether the
                // earlier digest goes before or after the password, and the salt always goes last.
                if (!passwordFirst) {
                    hash.TransformBlock(digest, 0, digest.Length, digest, 0);
                }
                hash.TransformBlock(pass, 0, pass.Length, pass, 0);
                if (passwordFirst) {
                    hash.TransformBlock(digest, 0, digest.Length, digest, 0);
                }
                hash.TransformFinalBlock(salt, 0, salt.Length);
                digest = CryptoHelper.a(hash);

                for (int inner = 1; inner < iterations; inner++) {
                    hash.Initialize();
                    digest = hash.ComputeHash(digest);
                }

                // The whole digest is copied unless the output fills first, and a length of zero
                // gives an empty array.
                while ((outputOffset < length) && (offset < digest.Length)) {
                    output[outputOffset++] = digest[offset++];
                }

                offset = 0;
            }
            return output;
        }

        /// <summary>
        /// Encoding.Default makes the derived bytes depend on the platform's default encoding.
        /// </summary>
        private static byte[] ToBytes(string value) {
            return System.Text.Encoding.Default.GetBytes(value);
        }

        private static byte[] Empty = new byte[0];
    }
}
