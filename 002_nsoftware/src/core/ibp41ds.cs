/*
 * Encrypts 8-byte blocks with a 16- or 24-byte key, turning each 8-byte part of the key into a
 * 32-word schedule through ibp41f4.a. With a 16-byte key the third schedule is the first one. e
 * hands the base's ge buffer to ibp41da.b.
 */
namespace nsoftware.core {
    using System.Security.Cryptography;

    internal class ibp41ds : ibp41jm {
        private uint[] a = new uint[32];

        private uint[] b = new uint[32];

        private uint[] c = new uint[32];

        internal ibp41ds(byte[] key, byte[] iv,
                                          CipherMode mode, PaddingMode padding) :
                                          base(iv, 8, 8, mode, padding) {
            ibp41f4.a(key, 0, a);
            ibp41f4.a(key, 8, b);
            if (key.Length == 24) {
                c = new uint[32];
                ibp41f4.a(key, 16, c);
            }
            else {
                c = a;
            }
            ga = true;
            gb = true;
        }

        protected override void e() {
            ibp41da.b(ge, a, b, c);
        }
    }
}
