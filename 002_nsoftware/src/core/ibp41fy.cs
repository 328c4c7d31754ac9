/*
 * Picks a compression codec by the mode in d, set with a(int) to pw (0), px (1) or c (2), and
 * wraps a stream in the matching decompressor or compressor classes. b(Stream) returns a readable
 * stream over a decompressor. a(Stream) returns a writable stream over a compressor set to level
 * 4. The byte-array overloads run a whole buffer through those wrappers in memory. IOExceptions
 * are rethrown as LibraryException.
 */
using System;
using System.IO;
using System.Windows.Forms;
using nsoftware.Sys.Internal.Public;
using nsoftware.Sys.Internal.Signatures;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  internal class ibp41fy : TimedComponent {
  public ibp41fy(Object context, Object owner) : base(owner) {
  }
    public void a(int mode) {
      d = mode;
    }
    public static int pw = 0;
    public static int px = 1;
    public static int c = 2;
    public int d = 0;
    private int level = 4;
    private bool leaveOpen = false;
    public Stream b(Stream input) {
      nsoftware.core.j2cs.StreamConnection buffer = new nsoftware.core.j2cs.StreamConnection(input);
      try {
        ibp41c3 decompressor = null;
        // Mode c uses ibp41ad and calls its c() before the stream is handed out. px uses ibp41eu
        // and pw uses the base ibp41c3.
        if (d == c) {
          decompressor = new ibp41ad(buffer);
          ((ibp41ad) decompressor).c();
        }
        else if (d == px) {
          decompressor = new ibp41eu(buffer);
        }
        else if (d == pw) {
          decompressor = new ibp41c3(buffer);
        }
        if (decompressor != null) {
          decompressor.a(leaveOpen);
        }
        return new nsoftware.core.j2cs.ibp41b(decompressor);
      }
      catch (IOException ex) {
        throw new LibraryException(ex);
      }
    }
    public Stream a(Stream output) {
      nsoftware.core.j2cs.StreamConnection buffer = new nsoftware.core.j2cs.StreamConnection(output);
      ibp41h0 compressor = null;
      if (d == c) {
        compressor = new ibp41hl(buffer);
      }
      else if (d == px) {
        compressor = new ibp41ib(buffer);
      }
      else if (d == pw) {
        compressor = new ibp41h0(buffer);
      }
      // leaveOpen and the level (4) are passed on only when a mode matched and a compressor was
      // built.
      if (compressor != null) {
        compressor.a(leaveOpen);
        compressor.b(level);
      }
      return new nsoftware.core.j2cs.ibp41i(compressor);
    }
    public byte[] b(byte[] input) {
      try {
        MemoryStream buffer = new MemoryStream();
        Stream compressor = a(buffer);
        compressor.Write(input, 0, input.Length);
        // Closing the compressor before ToArray flushes its trailing output into the MemoryStream.
        // ToArray still returns the contents after the MemoryStream itself is closed.
        compressor.Close();
        if (!leaveOpen) buffer.Close();
        byte[] data = buffer.ToArray();
        return data;
      }
      catch (IOException ex) {
        throw new LibraryException(ex);
      }
    }
    public byte[] a(byte[] input) {
      try {
        MemoryStream data = new MemoryStream(input);
        Stream decompressor = b(data);
        byte[] chunk = new byte[2000];
        ByteBuffer buffer = new ByteBuffer();
        int n;
        // Reads in 2000-byte chunks until Read returns 0, and appends only positive counts to the
        // ByteBuffer.
        while ((n = decompressor.Read(chunk, 0, chunk.Length)) != 0) {
          if (n > 0) buffer.c(chunk, 0, n);
        }
        decompressor.Close();
        if (!leaveOpen) data.Close();
        return buffer.f();
      }
      catch (IOException ex) {
        throw new LibraryException(ex);
      }
    }
  }
}
