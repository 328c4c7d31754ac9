/*
 * Allows 16- and 24-byte keys, that is 128 to 192 bits in steps of 64, with 16 bytes as the
 * default. Encryptors are made as ibp41ds and decryptors as ibp41fp, both using the current mode
 * and padding.
 */
namespace nsoftware.core {
    using System.Security.Cryptography;

    internal class ibp41gh : DesAlgorithm {
        public ibp41gh() {
            LegalKeySizesValue = new KeySizes[] {
                                                  new KeySizes(((64 / 1) * 2), ((64 / 1) * 3), 64)};
            KeySizeValue = ((64 / 1) * 2);
        }

        public override ICryptoTransform CreateDecryptor(byte[] rgbKey,
                                                                              byte[] rgbIV) {
            return new ibp41fp(rgbKey, rgbIV, ModeValue, PaddingValue);
        }

        public override ICryptoTransform CreateEncryptor(byte[] rgbKey,
                                                                              byte[] rgbIV) {
            return new ibp41ds(rgbKey, rgbIV, ModeValue, PaddingValue);
        }

        /// <summary>
        /// After the base stores the key, CheckKey runs on each 8-byte part, and on the third part
        /// only for a 24-byte key.
        /// </summary>
        public override void bb(byte[] key) {
            base.bb(key);
            CheckKey(KeyValue, 0);
            CheckKey(KeyValue, 8);
            if (KeyValue.Length == 24) {
                CheckKey(KeyValue, 16);
            }
        }
    }
}
