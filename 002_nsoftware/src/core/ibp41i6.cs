using System;
using System.IO;
using System.Security.Cryptography;

namespace nsoftware.core {
  /// <summary>
  /// Encoder and decoder of byte data. The format (f) selects the coding:
  /// 1 Base64, 2 quoted-printable, 3 URL, 6 MD5 digest, 7 SHA-1 digest, 8 hex.
  /// Data to encode is given with a/b, encoded data to decode with c; t encodes,
  /// o decodes, e runs an action (1 decode, 2 encode); m and af return the results.
  /// mb and mc are the input and output streams of the MIME part coders q, ac, ae, ag.
  /// </summary>
  internal class ibp41i6 {
    internal const int FormatBase64 = 1;
    internal const int FormatQuotedPrintable = 2;
    internal const int FormatUrl = 3;
    internal const int FormatMD5 = 6;
    internal const int FormatSHA1 = 7;
    internal const int FormatHex = 8;

    private const int MimeLineLength = 76;
    private static byte[] base64Alphabet = System.Text.Encoding.ASCII.GetBytes("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/");
    private static byte[] lowerHexDigits = System.Text.Encoding.ASCII.GetBytes("0123456789abcdef");
    private static byte[] upperHexDigits = System.Text.Encoding.ASCII.GetBytes("0123456789ABCDEF");

    internal int mi = FormatBase64;
    internal j2cs.StreamConnection mb = null;
    internal j2cs.StreamConnection mc = null;

    private object syncRoot;
    private byte[] decodedData = new byte[0];
    private byte[] encodedData = new byte[0];
    private bool encodeOption = false;
    private bool decodeOption = false;
    private bool lineBreaks = true;
    private int lineLength = 0;
    private bool[] urlAllowed = new bool[256];
    private bool[] urlEscaped = new bool[256];

    public ibp41i6(object owner, object sync) {
      syncRoot = (sync == null) ? new object() : sync;
    }

    // settings

    public void f(int format) {
      mi = format;
    }

    public void b(bool option) {
      encodeOption = option;
    }

    public void c(bool option) {
      decodeOption = option;
    }

    public void a(bool value) {
      lineBreaks = value;
    }

    public void c(int length) {
      lineLength = length;
    }

    // Whether the URL format leaves the character as it is (allowed) or escapes it.
    public void a(char ch, bool allowed) {
      if (ch < 256) {
        urlAllowed[ch] = allowed;
        urlEscaped[ch] = !allowed;
      }
    }

    // data

    public void a(byte[] data) {
      decodedData = (data == null) ? new byte[0] : data;
    }

    public void b(byte[] data, int offset, int length) {
      decodedData = Slice(data, offset, length);
    }

    public void c(byte[] data, int offset, int length) {
      encodedData = Slice(data, offset, length);
    }

    public byte[] m() {
      return encodedData;
    }

    public byte[] af() {
      return decodedData;
    }

    // actions

    public void e(int action) {
      switch (action) {
        case 1:
          o();
          break;
        case 2:
          t();
          break;
        default:
          throw new LibraryException(101, "Invalid action.");
      }
    }

    public void t() {
      lock (syncRoot) {
        encodedData = Encode(decodedData);
      }
    }

    public void o() {
      lock (syncRoot) {
        decodedData = Decode(encodedData);
      }
    }

    // MIME part coders: from mb to mc

    public void q() {
      WriteOutput(DecodeQuotedPrintable(ReadInput()));
    }

    public void ac() {
      WriteOutput(DecodeBase64(ReadInput()));
    }

    public void ag() {
      WriteOutput(EncodeQuotedPrintable(ReadInput(), MimeLineLength));
    }

    public void ae() {
      WriteOutput(EncodeBase64(ReadInput(), lineLength > 0 ? lineLength : MimeLineLength, true));
    }

    private byte[] ReadInput() {
      MemoryStream data = new MemoryStream();
      byte[] buffer = new byte[8192];
      int read;
      while ((read = mb.b8(buffer)) > 0) {
        data.Write(buffer, 0, read);
      }
      return data.ToArray();
    }

    private void WriteOutput(byte[] data) {
      mc.cj(data, 0, data.Length);
    }

    private byte[] Encode(byte[] data) {
      switch (mi) {
        case FormatBase64:
          return EncodeBase64(data, lineBreaks ? lineLength : 0, false);
        case FormatQuotedPrintable:
          return EncodeQuotedPrintable(data, lineBreaks && lineLength > 0 ? lineLength : MimeLineLength);
        case FormatUrl:
          return EncodeUrl(data);
        case FormatMD5:
          using (HashAlgorithm md5 = MD5.Create()) {
            return md5.ComputeHash(data);
          }
        case FormatSHA1:
          using (HashAlgorithm sha1 = SHA1.Create()) {
            return sha1.ComputeHash(data);
          }
        case FormatHex:
          return a(data, encodeOption);
        default:
          throw new LibraryException(102, "Unsupported format.");
      }
    }

    private byte[] Decode(byte[] data) {
      switch (mi) {
        case FormatBase64:
          return DecodeBase64(data);
        case FormatQuotedPrintable:
          return DecodeQuotedPrintable(data);
        case FormatUrl:
          return DecodeUrl(data);
        case FormatHex:
          return DecodeHex(data);
        default:
          throw new LibraryException(102, "Cannot decode this format.");
      }
    }

    // Base64

    private static byte[] EncodeBase64(byte[] data, int wrap, bool finalBreak) {
      MemoryStream output = new MemoryStream();
      int column = 0;
      for (int i = 0; i < data.Length; i += 3) {
        int remaining = data.Length - i;
        int block = (data[i] & 0xff) << 16;
        if (remaining > 1) block |= (data[i + 1] & 0xff) << 8;
        if (remaining > 2) block |= data[i + 2] & 0xff;
        byte[] quad = new byte[4];
        quad[0] = base64Alphabet[(block >> 18) & 63];
        quad[1] = base64Alphabet[(block >> 12) & 63];
        quad[2] = remaining > 1 ? base64Alphabet[(block >> 6) & 63] : (byte) '=';
        quad[3] = remaining > 2 ? base64Alphabet[block & 63] : (byte) '=';
        for (int k = 0; k < 4; k++) {
          if (wrap > 0 && column >= wrap) {
            output.WriteByte(13);
            output.WriteByte(10);
            column = 0;
          }
          output.WriteByte(quad[k]);
          column++;
        }
      }
      if (finalBreak && column > 0) {
        output.WriteByte(13);
        output.WriteByte(10);
      }
      return output.ToArray();
    }

    private static int Base64Value(int ch) {
      if (ch >= 'A' && ch <= 'Z') return ch - 'A';
      if (ch >= 'a' && ch <= 'z') return ch - 'a' + 26;
      if (ch >= '0' && ch <= '9') return ch - '0' + 52;
      if (ch == '+' || ch == '-') return 62;
      if (ch == '/' || ch == '_') return 63;
      return -1;
    }

    private static byte[] DecodeBase64(byte[] data) {
      MemoryStream output = new MemoryStream();
      int block = 0;
      int count = 0;
      foreach (byte b in data) {
        if (b == '=') {
          break;
        }
        int value = Base64Value(b);
        if (value < 0) {
          continue;
        }
        block = (block << 6) | value;
        count++;
        if (count == 4) {
          output.WriteByte((byte) (block >> 16));
          output.WriteByte((byte) (block >> 8));
          output.WriteByte((byte) block);
          block = 0;
          count = 0;
        }
      }
      if (count == 2) {
        output.WriteByte((byte) (block >> 4));
      } else if (count == 3) {
        output.WriteByte((byte) (block >> 10));
        output.WriteByte((byte) (block >> 2));
      } else if (count == 1) {
        throw new LibraryException(103, "Invalid Base64 data.");
      }
      return output.ToArray();
    }

    // quoted-printable

    private static byte[] EncodeQuotedPrintable(byte[] data, int wrap) {
      MemoryStream output = new MemoryStream();
      int column = 0;
      for (int i = 0; i < data.Length; i++) {
        int b = data[i] & 0xff;
        if (b == 13 && i + 1 < data.Length && data[i + 1] == 10) {
          output.WriteByte(13);
          output.WriteByte(10);
          column = 0;
          i++;
          continue;
        }
        bool lineEnd = (i + 1 == data.Length) || (data[i + 1] == 13);
        bool literal = (b >= 33 && b <= 126 && b != '=') || ((b == ' ' || b == '\t') && !lineEnd);
        int width = literal ? 1 : 3;
        if (column + width > wrap - 1) {
          output.WriteByte((byte) '=');
          output.WriteByte(13);
          output.WriteByte(10);
          column = 0;
        }
        if (literal) {
          output.WriteByte((byte) b);
        } else {
          output.WriteByte((byte) '=');
          output.WriteByte(upperHexDigits[b >> 4]);
          output.WriteByte(upperHexDigits[b & 15]);
        }
        column += width;
      }
      return output.ToArray();
    }

    private static byte[] DecodeQuotedPrintable(byte[] data) {
      MemoryStream output = new MemoryStream();
      for (int i = 0; i < data.Length; i++) {
        byte b = data[i];
        if (b != '=') {
          output.WriteByte(b);
          continue;
        }
        if (i + 1 < data.Length && data[i + 1] == 10) {
          i += 1;
        } else if (i + 2 < data.Length && data[i + 1] == 13 && data[i + 2] == 10) {
          i += 2;
        } else if (i + 2 < data.Length && HexValue(data[i + 1]) >= 0 && HexValue(data[i + 2]) >= 0) {
          output.WriteByte(parseHexDigit(data, i + 1));
          i += 2;
        } else {
          output.WriteByte(b);
        }
      }
      return output.ToArray();
    }

    // URL

    private bool IsUrlLiteral(int b) {
      if (urlEscaped[b]) return false;
      if (urlAllowed[b]) return true;
      return (b >= 'a' && b <= 'z') || (b >= 'A' && b <= 'Z') || (b >= '0' && b <= '9')
        || b == '-' || b == '_' || b == '.' || b == '~';
    }

    private byte[] EncodeUrl(byte[] data) {
      MemoryStream output = new MemoryStream();
      foreach (byte value in data) {
        int b = value & 0xff;
        if (b == ' ' && encodeOption && !urlAllowed[b]) {
          output.WriteByte((byte) '+');
        } else if (IsUrlLiteral(b)) {
          output.WriteByte((byte) b);
        } else {
          output.WriteByte((byte) '%');
          output.WriteByte(upperHexDigits[b >> 4]);
          output.WriteByte(upperHexDigits[b & 15]);
        }
      }
      return output.ToArray();
    }

    private byte[] DecodeUrl(byte[] data) {
      MemoryStream output = new MemoryStream();
      for (int i = 0; i < data.Length; i++) {
        byte b = data[i];
        if (b == '%' && i + 2 < data.Length && HexValue(data[i + 1]) >= 0 && HexValue(data[i + 2]) >= 0) {
          output.WriteByte(parseHexDigit(data, i + 1));
          i += 2;
        } else if (b == '+' && !decodeOption) {
          output.WriteByte((byte) ' ');
        } else {
          output.WriteByte(b);
        }
      }
      return output.ToArray();
    }

    // hex

    // Hex digits of the data; upper-case digits when upperCase is set.
    public static byte[] a(byte[] data, bool upperCase) {
      byte[] digits = upperCase ? upperHexDigits : lowerHexDigits;
      byte[] output = new byte[data.Length * 2];
      for (int i = 0; i < data.Length; i++) {
        output[2 * i] = digits[(data[i] >> 4) & 15];
        output[2 * i + 1] = digits[data[i] & 15];
      }
      return output;
    }

    private static byte[] DecodeHex(byte[] data) {
      MemoryStream output = new MemoryStream();
      int i = 0;
      while (i + 1 < data.Length) {
        if (HexValue(data[i]) < 0) {
          i++;
          continue;
        }
        if (HexValue(data[i + 1]) < 0) {
          throw new LibraryException(103, "Invalid hex data.");
        }
        output.WriteByte(parseHexDigit(data, i));
        i += 2;
      }
      return output.ToArray();
    }

    private static int HexValue(byte b) {
      if (b >= '0' && b <= '9') return b - '0';
      if (b >= 'a' && b <= 'f') return b - 'a' + 10;
      if (b >= 'A' && b <= 'F') return b - 'A' + 10;
      return -1;
    }

    // The byte written as two hex digits at the offset.
    public static byte parseHexDigit(byte[] data, int offset) {
      int high = (offset < data.Length) ? HexValue(data[offset]) : -1;
      int low = (offset + 1 < data.Length) ? HexValue(data[offset + 1]) : -1;
      if (high < 0 || low < 0) {
        throw new LibraryException(103, "Invalid hex digit.");
      }
      return (byte) ((high << 4) | low);
    }

    private static byte[] Slice(byte[] data, int offset, int length) {
      if (data == null) {
        return new byte[0];
      }
      byte[] result = new byte[length];
      Array.Copy(data, offset, result, 0, length);
      return result;
    }
  }
}
