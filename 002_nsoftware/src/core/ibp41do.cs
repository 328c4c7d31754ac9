/*
 * Parses a block of CRLF-separated header lines into parallel name and value arrays, and joins
 * folded lines (a CRLF followed by a space or tab) into one logical line before splitting. The
 * order of use is: c(string) stores the text, b() parses it, then c() gives the count and a(i) and
 * b(i) read each pair. Static helpers apply the same parse to fill a list of ibp41lk entries,
 * write such a list back out as header text, and search it by name.
 */
using System;
using System.Windows.Forms;
using nsoftware.Sys.Internal.Public;
using nsoftware.Sys.Internal.Signatures;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  internal class ibp41do {
    /// <summary>
    /// Only space and tab count here; they mark folded lines and are skipped after the colon.
    /// </summary>
    private static bool IsWhitespace(char value) {
      return value == ' ' || value == '\t';
    }
    private string text = "";
    private int position = 0;
    private string[] names;
    private string[] values;
    private int count = 0;
    internal ibp41do() {
      // Both arrays have a fixed capacity of MaxHeaders (500), and b() fills them from index 0.
      names = new string[MaxHeaders];
      values = new string[MaxHeaders];
    }

    public void c(string headers) {
      text = headers;
    }
    public int c() {
      return count;
    }
    public string a(int index) {
      return names[index];
    }
    public string b(int index) {
      return values[index];
    }
    /// <summary>
    /// Returns the next logical line starting at position and advances position past its CRLF. When
    /// the character after a CRLF is a space or tab, ibp41d4.hz is appended and reading continues,
    /// so "A: 1\r\n 2\r\nB: 3" yields "A: 1" + hz + " 2" and leaves position on "B". A last line
    /// with no CRLF is returned whole.
    /// </summary>
    private string ReadLine() {
      string buffer = "";
      while (position < text.Length) {
        int next = text.IndexOf("\r\n", position);
        if (next == -1) {
          int start = position;
          position = text.Length;
          return buffer + TextUtil.a(text, start);
        }

        else {
          buffer += TextUtil.a(text, position, next);
          position = next + 2;
          if (position == text.Length || !IsWhitespace(text[position])) {
            return buffer;
          }
          buffer += ibp41d4.hz;
        }
      }
      return buffer;
    }
    /// <summary>
    /// Resets count and position, so calling it again reparses from the start. Blank lines and
    /// lines without a colon are dropped. The name is the trimmed text before the first colon, and
    /// the value is the trimmed text after it.
    /// </summary>
    public void b() {
      count = 0;
      position = 0;
      while (position < text.Length) {
        string header = this.ReadLine();
        if (header.Length == 0) {
          continue;
        }
        int colon = header.IndexOf(':');
        if (colon < 0) {
          continue;
        }
        // The post-increment moves colon past the ':' so that the loop below starts on the value.
        names[count] = TextUtil.a(header, 0, colon++).Trim();
        while (colon < header.Length && IsWhitespace(header[colon])) {
          colon++;
        }
        values[count] = TextUtil.a(header, colon).Trim();
        count++;
      }
    }
    /// <summary>
    /// Returns the name part of one raw line: the text before the first colon, or the whole line if
    /// there is no colon. An empty line or a folded continuation line gives "".
    /// </summary>
    internal static string b(string line) {
      if (line.Length == 0 || line.StartsWith(" ") || line.StartsWith("\t")) return "";
      int colon = line.IndexOf(':');
      if (colon == -1) {
        colon = line.Length;
      }
      return TextUtil.a(line, 0, colon);
    }
    /// <summary>
    /// Returns the value part of one raw line. A continuation line loses only its first character.
    /// Otherwise the text after the first ": " is preferred, then the text after a bare ':', and ""
    /// when there is no colon.
    /// </summary>
    internal static string a(string line) {
      if (line.StartsWith(" ") || line.StartsWith("\t")) return TextUtil.a(line, 1);
      int separator = line.IndexOf(": ");
      if (separator != -1) {
        return TextUtil.a(line, separator + 2);
      }
      int colon = line.IndexOf(':');
      return colon == -1 ? "" : TextUtil.a(line, colon + 1);
    }
    public static void b(nsoftware.core.j2cs.ibp41d list, string headerText) {
      list.Clear();
      ibp41do headers = new ibp41do();
      headers.c(headerText);
      headers.b();
      for (int index = 0; index < headers.c(); index++) {
        string name = headers.a(index);
        string value = headers.b(index);
        // An entry with an empty name does not become a new ibp41lk; its value is passed to
        // a(value) on the object returned by list.a().
        if (name.Length == 0) {
          ((ibp41lk) list.a()).a(value);
        }
        else {
          list.a(new ibp41lk(name, value));
        }
      }
    }
    /// <summary>
    /// Writes each entry as name + ":" + " " + value + CRLF, so ("Host", "x") becomes "Host:
    /// x\r\n". An entry with an empty name is written as " value\r\n", which reads back as a folded
    /// line.
    /// </summary>
    public static string a(nsoftware.core.j2cs.ibp41d list) {
      string buffer = "";
      for (int index = 0; index < list.c(); index++) {
        ibp41lk header = (ibp41lk) list.b(index);
        if (header.b().Length > 0) {
          buffer += header.b() + ":";
        }
        buffer += " " + header.a() + "\r\n";
      }
      return buffer;
    }
    /// <summary>
    /// Returns true as soon as any entry's b(name) is true, and false for an empty list.
    /// </summary>
    public static bool a(nsoftware.core.j2cs.ibp41d list, string name) {
      for (int index = 0; index < list.c(); index++) {
        ibp41lk header = (ibp41lk) list.b(index);
        if (header.b(name)) {
          return true;
        }
      }
      return false;
    }
    static int MaxHeaders = 500;
  }
}
