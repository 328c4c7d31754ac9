/*
 * Drives the ibp41a2 in qe and writes what it produces to the IStreamControl in d. a(...) feeds
 * input, c() runs qe.d() and drains until qe.g() is true, and b() runs qe.e() and drains until
 * qe.h() is true; all output passes through the 4096-byte outputBuffer on its way to d.dr.
 */
using System.IO;
using System.Windows.Forms;
using nsoftware.Sys.Internal.Public;
using nsoftware.Sys.Internal.Signatures;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  internal class ibp41j3 {
    public ibp41j3(IStreamControl output) {
      d = output;
      outputBuffer = new byte[4096];
      qe = new ibp41a2();
    }
    public void b(int level) {
      qe.b(level);
    }
    private int DeflateChunk() {
      int enc = qe.c(outputBuffer, 0, outputBuffer.Length);
      // When qc is set, each output byte is XORed with qc.a() and the byte as produced is then
      // handed to qc.a(byte) before it is overwritten.
      if (qc != null) {
        for (int i = 0; i < enc; i++) {
          byte result = (byte) (outputBuffer[i] ^ qc.a());
          qc.a(outputBuffer[i]);
          outputBuffer[i] = result;
        }
      }
      if (enc > 0) {
        d.dr(outputBuffer, 0, enc);
      }
      return enc;
    }
    public virtual void a(byte[] data, int offset, int length) {
      while (length > 0) {
        // Input goes to qe in slices of at most 1000 bytes; a drain that writes nothing while
        // qe.c() is still false raises an IOException.
        int n = length < 1000 ? length : 1000;
        qe.b(data, offset, n);
        while (!qe.c()) {
          if (DeflateChunk() <= 0) {
            if (qe.c()) {
              break;
            }
            throw new IOException("Failed to deflate input.");
          }
         }
        offset += n;
        length -= n;
      }
    }
    public virtual void c() {
      qe.d();
      while (!qe.g()) {
        DeflateChunk();
      }
      d.dt();
    }
    public virtual void b() {
      qe.e();
      while (!qe.h()) {
        if (DeflateChunk() <= 0) {
          if (qe.h()) {
            break;
          }
          throw new LibraryException(199, "Unable to deflate all input.");
        }
       }
      // After b() drains, qe.a collects any last bytes, which get the same qc treatment before
      // being written.
      int finalBytesOut = qe.a(outputBuffer, 0, outputBuffer.Length);
      if (finalBytesOut > 0) {
        if (qc != null) {
          for (int i = 0; i < finalBytesOut; i++) {
            byte result = (byte) (outputBuffer[i] ^ qc.a());
            qc.a(outputBuffer[i]);
            outputBuffer[i] = result;
          }
        }
        d.dr(outputBuffer, 0, finalBytesOut);
      }
      d.dt();
    }
    protected internal ibp41gi qc = null;
    private byte[] outputBuffer = null;
    protected internal ibp41a2 qe = null;
    protected internal IStreamControl d = null;
    protected internal void c(int value) {
      // Writes the low 16 bits least significant byte first; a(int) adds the high half, so
      // 0x12345678 goes out as 78 56 34 12.
      d.ds((byte) value);
      d.ds((byte) (value >> 8));
    }
    protected internal void a(int value) {
      c(value);
      c(value >> 16);
    }
  }
}
