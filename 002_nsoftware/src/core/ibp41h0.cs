/*
 * Implements an output stream that sends written bytes through the ibp41j3 encoder qf into qg, an
 * ibp41lp wrapping the target connection. Flag c records that the virtual bx() hook has run before
 * the first write, and d records closing. cl() finishes the encoder, runs by(), then calls dt()
 * and du() on qg. After that, writes and flushes throw and further closes do nothing.
 */
using System;
using System.IO;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  internal class ibp41h0 : nsoftware.core.j2cs.StreamConnection {
  protected internal ibp41j3 qf = null;
  protected internal IStreamControl qg = null;
    public ibp41h0() {
      qg = null;
      qf = null;
      d = false;
    }
    /// <summary>
    /// Only this constructor builds qg and qf; the parameterless one leaves both null.
    /// </summary>
    public ibp41h0(nsoftware.core.j2cs.StreamConnection output) {
      qg = new ibp41lp(output, null);
      qf = new ibp41j3(qg);
      c = false;
      d = false;
    }
    internal void a(bool value) {
      if (qg != null) {
        qg.dq(value);
      }
    }
    /// <summary>
    /// Forwards the level to qf, so it needs the constructor that builds qf.
    /// </summary>
    internal void b(int level) {
      qf.b(level);
    }
    protected internal virtual void bx() {
    }
    protected internal virtual void by() {
    }
    public override void cm(int value) {
      byte[] buf = new byte[1];
      buf[0] = (byte) value;
      cj(buf, 0, 1);
    }
    public override void ci(byte[] data){
      cj(data, 0, data.Length);
    }
    /// <summary>
    /// Rejects writes after close and ranges that are negative or run past the array. On the first
    /// accepted write it calls bx() once before passing the bytes to qf.
    /// </summary>
    public override void cj(byte[] data, int offset, int length){
      if (d) {
        throw new IOException("Output stream was already closed.");
      }
      if (offset < 0 || offset + length > data.Length) {
        throw new Exception("Array index out of bounds.");
      }
      if (!c) {
        bx();
        c = true;
      }
      qf.a(data, offset, length);
    }
    /// <summary>
    /// If nothing was written, bx() still runs here so that the bx()/by() pair happens around even
    /// an empty stream.
    /// </summary>
    public override void cl(){
      if (d) {
        return;
      }
      if (!c) {
        bx();
      }
      qf.c();
      by();
      qg.dt();
      qg.du();
      d = true;
    }
    /// <summary>
    /// Flushing pushes qf's pending output with b() and then calls dt() on qg, without finishing
    /// the encoder.
    /// </summary>
    public override void ck(){
      if (d) {
        throw new IOException("Output stream was already closed.");
      }
      qf.b();
      qg.dt();
    }
    protected internal bool c = false;
    internal bool d = true;
    protected internal void a(int value) {
      qf.a(value);
    }
  }
}
