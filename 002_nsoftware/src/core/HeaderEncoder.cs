/*
 * Encodes header values and breaks long header lines. EncodeHeader walks a value one character at
 * a time and groups words into runs that share a charset. It passes each run to AppendEncoded,
 * which writes plain runs word by word and other runs as RFC 2047 "=?charset?B?...?="
 * encoded-words. Both paths go through Append, which tracks the column and inserts ibp41x.l once
 * the column passes maxLength. Each instance keeps a mode and a decode/encode charset pair, set by
 * SetMode or SetCharset. EncodeHeader uses only the encode side, while DecodeText and EncodeText
 * convert bytes with the matching side of the pair.
 */
using System;
using System.Text;
using nsoftware.core.j2cs;

namespace nsoftware.core {
    class HeaderEncoder : TextUtil {
        private static ibp41d defaultCharsets = new ibp41d();
        /// <summary>
        /// Holds 0 or 1 once SetMode has run; mode 1 is the one that sets ISO-2022-JP as the encode
        /// charset.
        /// </summary>
        private int mode;
        /// <summary>
        /// A null decode or encode charset makes DecodeText and EncodeText use the system default
        /// encoding, and makes EncodeHeader use NoCharset.
        /// </summary>
        private string decodeCharset;
        private string encodeCharset;
        private ibp41d charsets = new ibp41d();

        /// <summary>
        /// Fills the shared list with the same two entries that mode 0 gives each instance.
        /// </summary>
        static HeaderEncoder() {
            defaultCharsets.a(NoCharset);
            defaultCharsets.a(UsAscii);
        }

        /// <summary>
        /// With detectMode false SetMode is never called, so mode stays 0, both charsets stay null
        /// and the charsets list has nothing added to it.
        /// </summary>
        public HeaderEncoder(bool detectMode) {
            if (detectMode) {
                // 932 is the Japanese Windows code page, so a machine using it gets mode 1 and
                // ISO-2022-JP header encoding.
                if (Encoding.Default.CodePage == 932) {
                    this.SetMode(1);
                }
                else {
                    this.SetMode(0);
                }
            }
        }

        internal void SetMode(int value) {
            // Any value outside 0..1 falls back to 0, so SetMode(5) and SetMode(-1) both give mode
            // 0.
            mode = value < 0 || value >= 2 ? 0 : value;
            // A fresh list is built on each call, so entries from the previous mode do not carry
            // over.
            charsets = new ibp41d();
            switch (mode) {
            case 0:
                encodeCharset = decodeCharset = null;
                charsets.a(NoCharset);
                charsets.a(UsAscii);
                break;
            case 1:
                encodeCharset = Iso2022Jp;
                decodeCharset = DefaultDecodeCharset;
                charsets.a(NoCharset);
                charsets.a(UsAscii);
                charsets.a(Iso2022Jp);
                break;
            }
        }

        internal int GetMode() {
            return mode;
        }

        /// <summary>
        /// Joins the pair as "decode/encode", leaving out the encode part when it is empty or equal
        /// to the decode part. For example, decode "ISO-2022-JP" with encode "UTF-8" gives
        /// "ISO-2022-JP/UTF-8". The slash is added only when the decode part is non-empty.
        /// </summary>
        internal string GetCharset() {
            string result = (decodeCharset == null) ? ibp41x.c : decodeCharset;

            if (encodeCharset != null && encodeCharset.Length > 0 && !result.Equals(encodeCharset)) {
                if (result.Length > 0) result += "/";
                result += encodeCharset;
            }

            return result;
        }

        /// <summary>
        /// Reverses GetCharset. Without a slash, the one name is used for both decode and encode.
        /// </summary>
        internal void SetCharset(string value) {
            if (value == null) {
                value = ibp41x.c;
            }

            int slash = value.IndexOf("/");
            // Splits at the first slash only, so "A/B/C" gives decode "A" and encode "B/C".
            decodeCharset = slash == -1 ? value : TextUtil.Substring(value, 0, slash);
            encodeCharset = slash == -1 ? value : TextUtil.Substring(value, slash + 1);
        }

        private static String CharsetFor(char ch) {
            // The mask keeps any bit at or above 0x80, so 'A' (0x41) needs no charset while 'é'
            // (0xE9) needs UTF-8.
            return (ch & 0xff80) != 0 ? TextUtil.Utf8 : TextUtil.NoCharset;
        }

        internal String EncodeHeader(String name, String value, int maxLength) {
            // The instance's encode charset becomes the forced charset for every non-ASCII run in
            // the header.
            return EncodeHeader(name, value, maxLength, encodeCharset == null ? TextUtil.NoCharset : encodeCharset);
        }

        /// <summary>
        /// Returns the new column. Callers must feed that value back in for line breaking to stay
        /// correct.
        /// </summary>
        private static int Append(ByteBuffer buffer, byte[] data, int column, int maxLength) {
            buffer.e(data);
            column += data.Length;

            if (column > maxLength) {
                int breakPos = Math.Max(buffer.b(ibp41x.j), buffer.b(ibp41x.k));
                
                // Walks back over spaces and tabs before breakPos. If a CR or LF is reached, the
                // column is returned with no break inserted; any other byte ends the walk.
                for (int i = breakPos - 1; i > 0; i--) {
                    byte ch = buffer.c(i);
                    if (ch == '\n' || ch == '\r') {
                        return column;
                    }
                    if (ch != ' ' && ch != '\t') {
                        break;
                    }
                }

                byte[] rest = buffer.d(breakPos);
                
                // The bytes of rest end up after ibp41x.l, so the new column is the length of
                // rest.
                buffer.b(breakPos).e(ibp41x.l).e(rest);
                column = rest.Length;
            }
            return column;
        }

        /// <summary>
        /// Writes one run of text. previousCharset is the charset of the run written just before,
        /// and it decides how the run's start joins to that earlier output.
        /// </summary>
        private static void AppendEncoded(ByteBuffer buffer, String text, String charset, String previousCharset, int maxLength) {
            int lineStart = buffer.b(ibp41x.l) + 2;
            // A lookup result of -1 would make lineStart 1, so lineStart is set to 0 and the
            // column counts from the start of the buffer.
            if (lineStart == 1) lineStart = 0;

            int column = buffer.b() - lineStart;

            // Plain runs are never encoded; they are only split into words so that Append can
            // break the line between them.
            if (charset.Equals(NoCharset) || charset.Equals(UsAscii)) {
                ibp41a word = new ibp41a();

                for (int i = 0; i < text.Length; i++) {
                    char ch = text[i];

                    switch (ch) {
                    case ' ':
                    case '\t':
                    case '\r':
                    case '\n':
                        column = Append(buffer, TextUtil.Latin1Bytes(word.b()), column, maxLength);
                        // Each whitespace character opens the next word, so it stays in front of
                        // that word when Append breaks the line.
                        word = new ibp41a(ch + ibp41x.c);
                        break;

                    default:
                        word.a(ch);
                        break;
                    }
                }

                // The returned column is not kept, because nothing more is written for this run.
                Append(buffer, TextUtil.Latin1Bytes(word.b()), column, maxLength);
            }
            else {
                ByteBuffer encoded = new ByteBuffer();
                ibp41i6 encoder = new ibp41i6(null, new object());
                encoder.f(1);
                encoder.a(false);

                int pos = 0;

                // After plain text, one leading space or tab is written raw, outside the
                // encoded-word, so it still separates the two runs.
                if (previousCharset.Equals(NoCharset)) {
                    char first = text[pos];
                    if (first == ' ' || first == '\t') {
                        pos++;
                        column = Append(buffer, new byte[] { (byte)first }, column, maxLength);
                    }
                }
                else {
                    encoded.a(ibp41x.j);
                }

                byte[] prefix = TextUtil.Latin1Bytes("=?" + charset + "?B?");
                byte[] suffix = TextUtil.Latin1Bytes("?=");
                int overhead = prefix.Length + suffix.Length;
                // Converts the line budget into a budget for the encoded payload. For example,
                // with maxLength 76 and "UTF-8", the overhead is 10+2=12, giving (76-4-12)*3/4 =
                // 45.
                maxLength = (maxLength - 4 - overhead) * 3 / 4;

                while (pos < text.Length) {
                    try {
                        int available = maxLength - column;

                        // When the current line is too full, available is measured again from the
                        // last break; if that is still under 16, most of a whole line is assumed.
                        if (available < 16) {
                            int lineBreak = Math.Max(buffer.b(ibp41x.j), buffer.b(ibp41x.k));
                            available = maxLength - (buffer.b() - lineBreak);
                        }

                        if (available < 16) {
                            available = maxLength - 1;
                        }

                        // Shrinks the byte budget to a character count. With available 45, the sum
                        // is 45*3/4/2 = 16, and after the 2 taken off below it becomes 14
                        // characters per chunk.
                        int end = pos + available * 3/4/2;

                        if (end > text.Length) {
                            end = text.Length;
                        }
                        else {
                            end -= 2;
                        }

                        // Each chunk is split by characters before being converted, so a chunk
                        // boundary never falls inside a multibyte character.
                        encoder.a(TextUtil.GetBytes(TextUtil.Substring(text, pos, end), charset));
                        encoder.t();
                        byte[] chunk = encoder.m();

                        encoded.c(prefix, 0, prefix.Length);
                        encoded.c(chunk, 0, chunk.Length);
                        encoded.c(suffix, 0, suffix.Length);

                        // ibp41x.l follows every chunk except the last, so each encoded-word after
                        // the first starts on its own line.
                        if (end < text.Length) encoded.c(ibp41x.l, 0, ibp41x.l.Length);

                        column = Append(buffer, encoded.f(), column, maxLength);
                        pos = end;
                        encoded.a(ibp41x.j);
                    }
                    catch (System.Exception) {
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// Groups characters into runs by the charset they need and writes each finished run
        /// through AppendEncoded. pending holds the words of the current run, word holds the word
        /// being built, and current/previous are the charsets of the current and last written runs.
        /// </summary>
        private static String EncodeHeader(string name, string value, int maxLength, string charset) {
            ByteBuffer buffer = new ByteBuffer();
            buffer.b(name);
            string pending = ibp41x.c;
            string word = ibp41x.c;
            string candidate = TextUtil.NoCharset;
            string current = TextUtil.NoCharset;
            string previous = TextUtil.NoCharset;

            for (int i = 0; i < value.Length; i++) {
                char ch = value[i];
                string required;

                // CR and LF become spaces, so the value cannot bring its own line breaks into the
                // output.
                if (ch == '\r' || ch == '\n') ch = ' ';

                if (ch == ' ' || ch == '\t') {
                    pending += word;
                    word = ch + ibp41x.c;
                    candidate = TextUtil.NoCharset;
                }
                else if (ch == '"') {
                    // An unescaped double quote flushes the current run and is written plain;
                    // charset state then resets, so quoted text begins a new run. A quote after a
                    // backslash stays in the word.
                    if (!word.ToString().EndsWith("\\")) {
                        pending += word;

                        if (pending.Length > 0) AppendEncoded(buffer, pending.ToString(), current, previous, maxLength);

                        pending = ibp41x.c;

                        AppendEncoded(buffer, "\"", TextUtil.NoCharset, current, maxLength);

                        previous = current = candidate = TextUtil.NoCharset;
                        word = ibp41x.c;
                    }
                    else {
                        word += ch;
                    }
                }
                else {
                    required = CharsetFor(ch);

                    // On a switch, a non-empty forced charset is used in place of the one
                    // CharsetFor asks for. For example, 'é' under "ISO-2022-JP" starts an
                    // ISO-2022-JP run, not a UTF-8 one. Later ASCII characters do not switch the
                    // run back; only an unescaped quote resets it.
                    if (!required.Equals(candidate)) {
                        if (required.Equals(current)) {
                            candidate = required;
                        }
                        else if (!current.Equals(charset) && charset.Length > 0) {
                            if (pending.Length > 0) AppendEncoded(buffer, pending.ToString(), current, previous, maxLength);
                            pending = ibp41x.c;
                            previous = current;
                            candidate = current = charset;
                        }
                        else if (!required.Equals(TextUtil.NoCharset) && charset.Length == 0) {
                            if (pending.Length > 0) AppendEncoded(buffer, pending.ToString(), current, previous, maxLength);
                            pending = ibp41x.c;
                            previous = current;
                            candidate = current = required;
                        }
                    }
                    
                    word += ch;
                }
            }

            pending += word;
            // The final flush runs even if pending is empty, so the last word is always written.
            AppendEncoded(buffer, pending.ToString(), current, previous, maxLength);

            return TextUtil.Latin1String(buffer.f());
        }

        internal String DecodeText(byte[] data) {
            // An empty or null decode charset means the system default encoding is used.
            return decodeCharset != null && decodeCharset.Length > 0 ? TextUtil.GetString(data, decodeCharset) : TextUtil.DefaultString(data);
        }

        internal byte[] EncodeText(String text) {
            return encodeCharset != null && encodeCharset.Length > 0 ? TextUtil.GetBytes(text, encodeCharset) : TextUtil.DefaultBytes(text);
        }
    }
}
