/*
 * Runs one 8-byte block in place through three key schedules. b applies ibp41f4.b, then ibp41f4.a,
 * then ibp41f4.b with key1, key2 and key3. a mirrors this, using the keys in reverse order with
 * the two steps swapped. Only the first 8 bytes of data are read and overwritten.
 */
namespace nsoftware.core {
    using System.Security.Cryptography;

    internal class ibp41da : ibp41gh {
        internal static void b(byte[] data, uint[] key1, uint[] key2, uint[] key3) {
            uint[] block = new uint[2];
            int k = 0, r = 0;
            // Bytes are packed little-endian, and the r++ reads run left to right, so the bytes 01
            // 02 03 04 make block[0] equal 0x04030201.
            for (; k < 2; k++)
                block[k] = (uint)(data[r++] & 0xff | (data[r++] << 8 & 0xff00) |
                    (data[r++] << 16 & 0xff0000)) | (uint)(data[r++] << 24 & 0xff000000);
            ibp41f4.b(block, key1);
            ibp41f4.a(block, key2);
            ibp41f4.b(block, key3);
            k = r = 0;
            // Unpacks in the same byte order, so each result byte lands back where its source byte
            // came from.
            for (; k < 2; k++) {
                data[r++] = (byte)block[k];
                data[r++] = (byte)(block[k] >> 8);
                data[r++] = (byte)(block[k] >> 0x10);
                data[r++] = (byte)(block[k] >> 0x18);
            }
        }

        internal static void a(byte[] data, uint[] key1, uint[] key2, uint[] key3) {
            uint[] block = new uint[2];
            int k = 0, r = 0;
            for (; k < 2; k++)
                block[k] = (uint)(data[r++] & 0xff) | (uint)(data[r++] << 8 & 0xff00) |
                    (uint)(data[r++] << 16 & 0xff0000) | (uint)(data[r++] << 24 & 0xff000000);
            ibp41f4.a(block, key3);
            ibp41f4.b(block, key2);
            ibp41f4.a(block, key1);
            k = r = 0;
            for (; k < 2; k++) {
                data[r++] = (byte)block[k];
                data[r++] = (byte)(block[k] >> 8);
                data[r++] = (byte)(block[k] >> 0x10);
                data[r++] = (byte)(block[k] >> 0x18);
            }
        }
    }
}
