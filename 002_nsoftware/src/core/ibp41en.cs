/*
 * Computes an Adler-32 checksum incrementally: t() folds bytes into two running sums modulo 65521,
 * u() packs them as (c << 16) + b, and v() returns that value as four big-endian bytes.
 */
namespace nsoftware.core {
  internal class ibp41en : IBufferedSink {
    internal int b;
    internal int c;
    internal int a = 65521;
    public ibp41en() {
      b = 1;
      c = 0;
    }
    public void t(byte[] data, int offset, int length) {
      for (int i = offset; i < offset + length; i++) {
        b = (b + (data[i] & 0xff)) % a;
        c = (c + b) % a;
      }
    }
    public long u() {
      return ((long) c << 16) + b;
    }
    public byte[] v() {
      long converted = u();
      byte[] bytes = new byte[4];
      for (int i = 0; i < 4; i++)
        bytes[i] = (byte) ((converted >> (24 - 8 * i)) & 0xFFL);
      return bytes;
    }
  }
}
