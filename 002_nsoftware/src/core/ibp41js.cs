/*
 * Bit buffer: a(value, bits) packs bits least significant first into qb and moves them into py two
 * bytes at a time, and a(output, offset, length) copies out whole bytes from index pz up to qa.
 */
using System;
using System.Windows.Forms;
using nsoftware.Sys.Internal.Public;
using nsoftware.Sys.Internal.Signatures;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  internal class ibp41js {
    public ibp41js() {
      py = new byte[33068];
      f = 33048;
    }
    public void b() {
      pz = 0;
      qa = 0;
      e = 0;
    }
    public void a() {
      byte[] newPending = new byte[py.Length * 2];
      nsoftware.core.j2cs.ibp41o.a(py, 0, newPending, 0, py.Length);
      py = newPending;
      // f stays 20 below the array length, so a write is checked for growth before the array is
      // nearly full.
      f = py.Length - 20;
    }
    public void d() {
      // Flushes leftover bits: up to 8 give one byte, 9 to 15 give two.
      if (qa == py.Length) a();
      if (e > 0) py[qa++] = (byte) qb;
      if (e > 8) py[qa++] = (byte) (qb >> 8);
      qb = 0;
      e = 0;
    }
    public void a(int value, int bits) {
      qb |= value << e;
      e += bits;

      if (e >= 16) {
        if (qa > f) a();

        py[qa++] = (byte) qb;
        py[qa++] = (byte) (qb >> 8);
        qb >>= 16;
        e -= 16;
      }
    }
    public bool c() {
      return qa == 0;
    }
    public int a(byte[] output, int offset, int length) {
      if (e >= 8) {
        py[qa++] = (byte) qb;
        qb >>= 8;
        e -= 8;
      }
      length = Math.Min(length, qa - pz);
      nsoftware.core.j2cs.ibp41o.a(py, pz, output, offset, length);
      pz += length;
      // Once everything has been read both indexes go back to 0, so c() reports empty.
      if (pz == qa) qa = pz = 0;
      return length;
    }
    protected internal byte[] py;
    internal int pz;
    internal int qa;
    internal int qb;
    internal int e;
    internal int f;
  }
}
