/*
 * Static text and byte helpers shared by the core classes. They cover charset conversion,
 * bounds-clamped copies, Base64 and other formats through the ibp41i6 coder, big- and
 * little-endian integer packing, hex formatting, PEM armoring and unarmoring, and string splitting
 * and joining. The charset constants feed both Encoding.GetEncoding and HeaderEncoder. Conversion
 * failures from the framework are wrapped in LibraryException, while coder failures in Encode and
 * Decode become ibp41x.ho. The short-named members at the end only forward to the named helpers.
 */
using System;
using System.Globalization;
using System.Text;
using nsoftware.core.j2cs;

namespace nsoftware.core {
    class TextUtil : ibp41x {
        /// <summary>
        /// These names are passed to Encoding.GetEncoding, and HeaderEncoder also writes them into
        /// encoded-words.
        /// </summary>
        internal static string UsAscii = "US-ASCII";
        internal static string Utf8 = "UTF-8";
        internal static string Latin1 = "ISO-8859-1";
        internal static string Iso2022Jp = "ISO-2022-JP";
        internal static string ShiftJis = "SJIS";
        internal static string NoCharset = ibp41x.c;
        internal static string DefaultDecodeCharset = ibp41x.c;
        internal static byte[] CertificateBegin = Latin1Bytes("-----BEGIN CERTIFICATE-----");
        internal static byte[] CertificateEnd = Latin1Bytes("-----END CERTIFICATE-----");

        public static string NotNull(String value) {
            return value == null ? ibp41x.c : value;
        }
        public static byte[] NotNull(byte[] data) {
            return data == null ? ibp41x.ho : data;
        }
        public static byte[] Copy(byte[] data) {
            // A null input gives ibp41x.ho rather than null, so callers can skip a null check.
            return data == null ? ibp41x.ho : CopyRange(data, 0, data.Length);
        }
        /// <summary>
        /// Clamps the range instead of throwing. For example, with 10 bytes, offset 8 and length 5
        /// give the last 2 bytes, while offset 12 is clamped to 10 and gives an empty array.
        /// </summary>
        public static byte[] Copy(byte[] data, int offset, int length) {
            if (data == null) return ibp41x.ho;
            if (offset < 0) {
                offset = 0;
            }
            else if (offset > data.Length) {
                offset = data.Length;
            }
            if (length < 0) length = 0;
            if (offset + length > data.Length) {
                length = data.Length - offset;
            }
            return CopyRange(data, offset, length);
        }

        /// <summary>
        /// Does no bounds checking, so callers must already have checked the range.
        /// </summary>
        static private byte[] CopyRange(byte[] data, int offset, int length) {
            byte[] result = new byte[length];
            Array.Copy(data, offset, result, 0, length);

            return result;
        }

        internal static byte[] Base64Decode(byte[] data) {
            return Decode(1, data);
        }

        internal static byte[] Base64Encode(byte[] data) {
            return Base64Encode(data, 0, data.Length);
        }

        internal static byte[] Base64Encode(byte[] data, int offset, int length) {
            return Encode(1, data, offset, length);
        }

        /// <summary>
        /// Both sides go through the system default encoding, so non-ASCII text depends on the
        /// machine's code page.
        /// </summary>
        internal static String Decode(int format, String text) {
            return DefaultString(Decode(format, DefaultBytes(text)));
        }

        internal static byte[] Decode(int format, byte[] data) {
            return Decode(format, data, 0, data.Length);
        }

        /// <summary>
        /// A LibraryException from the coder gives ibp41x.ho instead of being raised; any other
        /// exception still propagates.
        /// </summary>
        internal static byte[] Decode(int format, byte[] data, int offset, int length) {
            ibp41i6 coder = new ibp41i6(null, new object());
            coder.c(false);
            coder.c(data, offset, length);
            coder.f(format);

            try {
                coder.o();
            }
            catch (LibraryException) {
                return ibp41x.ho;
            }

            return coder.af();
        }

        internal static String Encode(int format, String text) {
            return DefaultString(Encode(format, DefaultBytes(text)));
        }

        internal static String Encode(int format, String text, bool option) {
            return DefaultString(Encode(format, DefaultBytes(text), option));
        }

        internal static byte[] Encode(int format, byte[] data) {
            return Encode(format, data, 0, data.Length, false);
        }

        internal static byte[] Encode(int format, byte[] data, bool option) {
            return Encode(format, data, 0, data.Length, option);
        }

        internal static byte[] Encode(int format, byte[] data, int offset, int length) {
            return Encode(format, data, offset, length, false);
        }

        /// <summary>
        /// Same pattern as Decode: the coder is loaded with the input and the format, then run, and
        /// a LibraryException gives ibp41x.ho.
        /// </summary>
        internal static byte[] Encode(int format, byte[] data, int offset, int length, bool option) {
            ibp41i6 coder = new ibp41i6(null, new object());
            coder.b(option);
            coder.b(data, offset, length);
            coder.f(format);

            try {
                coder.t();
            }
            catch (LibraryException) {
                return ibp41x.ho;
            }

            return coder.m();
        }

        /// <summary>
        /// Reads length bytes into an int. Bytes 0x12 0x34 give 0x1234 big-endian and 0x3412
        /// little-endian.
        /// </summary>
        internal static int ReadInt(byte[] data, int offset, int length, bool littleEndian) {
            int result = 0;

            if (littleEndian) {
                for (int i = 0; i < length; i++) {
                    result |= (data[offset++] & 0xff) << (8 * i);
                }
            }
            else {
                while (length-- > 0) {
                    result = (result << 8) | (data[offset++] & 0xff);
                }
            }

            return result;
        }

        internal static int ReadInt(byte[] data, int offset, int length) {
            return ReadInt(data, offset, length, false);
        }

        internal static byte[] ToLittleEndianBytes(int value) {
            int length = 4;
            uint mask = 4278190080;
            // Drops high zero bytes, starting from mask 0xFF000000 and keeping at least one byte.
            // For example, 0x1234 fails the 0xFF000000 and 0x00FF0000 tests and stops at 0xFF00,
            // giving the 2 bytes {0x34, 0x12}. A value of 0 gives {0}, and a negative value keeps
            // all 4 bytes.
            for ( ; length > 1 && (value & mask) == 0; length--, mask = mask >> 8);
            byte[] result = new byte[length];

            for (int i = 0; i < length; i++, value = value >> 8)  {
                result[i] = (byte)value;
            }
            
            return result;
        }

        /// <summary>
        /// Writes the low length bytes big-endian, with length capped at 4. For example, (0x1234,
        /// 2) gives {0x12, 0x34} and (0x1234, 1) gives {0x34}.
        /// </summary>
        internal static byte[] IntToBytes(int value, int length) {
            length = Math.Min(length, 4);
            byte[] result = new byte[length];

            for (int i = 0; i < length; value = value >> 8) {
                result[length - i++ - 1] = (byte)(value & 0xff);
            }
            
            return result;
        }

        /// <summary>
        /// Always returns two uppercase hex digits. 5 becomes "05", 0x1AB keeps its first two
        /// digits "1A", and -1 formats as "FFFFFFFF" and becomes "FF".
        /// </summary>
        internal static String ToHexByte(int value) {
            try {
                String hex = ToHex(value).ToUpper();

                if (hex.Length > 2) {
                    return Substring(hex, 0, 2);
                }
                else if (hex.Length < 2) {
                    return "0" + hex;
                }
                else {
                    return hex;
                }
            }
            catch (Exception) {
                throw new LibraryException(202, "Invalid argument.");
            }
        }

        internal static String ToHexString(byte[] data) {
            return ToHexString(data, " ");
        }

        /// <summary>
        /// Puts the separator between bytes but not after the last one, so {0x0A, 0xFF} gives "0A
        /// FF".
        /// </summary>
        internal static string ToHexString(byte[] data, string separator) {
            ibp41a builder;
            int i;

            if (data == null) {
                return ibp41x.c;
            }

            builder = new ibp41a();

            for (i = 0; i < data.Length; i++) {
                builder.a(ToHexByte((int)data[i]));

                if (i < data.Length - 1) {
                    builder.a(separator);
                }
            }

            return builder.b();

        }

        public static byte[] PemDecodeCertificate(byte[] data) {
            return PemDecode(data, "CERTIFICATE");
        }

        internal static byte[] PemEncode(byte[] data, String label) {
            return PemEncode(data, label, 5);
        }

        internal static byte[] PemEncode(byte[] data, String label, int dashes) {
            return PemEncode(data, label, dashes, "");
        }

        /// <summary>
        /// Together these overloads default to 5 dashes, no headers and 72-character Base64 lines.
        /// </summary>
        internal static byte[] PemEncode(byte[] data, String label, int dashes, string headers) {
            return PemEncode(data, label, dashes, 72, headers);
        }

        internal static byte[] PemEncode(byte[] data, String label, int dashes,
                                   int lineLength, string headers) {

            // Empty or null input gives ibp41x.ho, not an empty PEM block.
            if (data == null || data.Length == 0) return ibp41x.ho;

            if (headers == null) {
                headers = "";
            }
            else if (headers.Length > 0) {
                // Any header block is made to end in CRLF, so the data that follows starts on its
                // own line.
                if (!headers.EndsWith("\r\n")) {
                    headers += "\r\n";
                }
            }
            
            String dashText = "";

            for (int i = 0; i < dashes; i++)  {
                dashText += "-";
            }

            String padding = "";

            // With fewer than 5 dashes, spaces fill the gap on each side so the marker keeps its
            // width. For example, 3 dashes gives "---  BEGIN X  ---".
            for (int i = dashes; i < 5; i++) {
                padding += " ";
            }

            byte[] beginLine = Latin1Bytes(dashText + padding + "BEGIN " + label.ToUpper() + padding + dashText + "\r\n");
            byte[] endLine = Latin1Bytes(dashText + padding + "END " + label.ToUpper() + padding + dashText + "\r\n");
            byte[] lineEnd;

            // Only data seen as binary is Base64-encoded, using format 1 and the line length;
            // ASCII data is taken as already encoded and is written as it is.
            if (IsBinary(data)) {
                ibp41i6 coder = new ibp41i6(null, new object());
                coder.b(data, 0, data.Length);
                coder.f(1);
                coder.c(lineLength);
                coder.t();
                data = coder.m();
            }

            if (ByteBuffer.b(data, ibp41x.l)) {
                lineEnd = ibp41x.ho;
            }
            else {
                lineEnd = ibp41x.l;
            }

            return new ByteBuffer().e(beginLine).b(headers).e(data).e(lineEnd).e(endLine).f();
        }

        internal static bool IsBinary(byte[] data) {
            // Only the first 5000 bytes are checked, and a single byte above 127 is enough to
            // count the data as binary. Base64 text never has such a byte.
            int limit = Math.Min(5000, data.Length);

            for (int i = 0; i < limit; i++) {
                if (data[i] > 127) {
                    return true;
                }
            }

            return false;
        }

        internal static byte[] PemDecode(byte[] data, string label) {
            if (data == null || data.Length == 0) return ibp41x.ho;

            byte[] beginLine = Latin1Bytes("-----BEGIN " + label.ToUpper() + "-----");
            byte[] endLine = Latin1Bytes("-----END " + label.ToUpper() + "-----");
            ByteBuffer buffer = new ByteBuffer();
            buffer.a(data);
            // When the begin marker is missing, the bytes are taken as a string and read again
            // through ibp41f/ibp41e, and the search is repeated. An IOException during that read
            // gives ibp41x.ho.
            int start = buffer.d(beginLine);

            if (start == -1) {
                j2cs.ibp41f file = new j2cs.ibp41f(DefaultString(data));

                if (file.b()) {
                    ibp41e input = null;

                    try {
                        input = new ibp41e(file);
                        data = new byte[(int)file.c()];
                        int read = 0;
                        int total = 0;

                        while ((read = input.cb(data, total, data.Length - total)) > 0) {
                            total += read;
                        }

                        input.cl();
                        buffer.a(data);
                    }
                    catch (System.IO.IOException) {
                        return ibp41x.ho;
                    }
                }
                start = buffer.d(beginLine);
            }

            // The slice starts just after the begin marker, or at 0 when there is no marker, so
            // marker-less input is read from its first byte.
            if (start >= 0) {
                start += beginLine.Length;
            }
            else if (start < 0) {
                start = 0;
            }

            int end = buffer.b(endLine, start);
            // An end-marker result below start, such as -1, makes the slice run to the end of the
            // data.
            if (end < start) {
                end = data.Length;
            }

            data = Copy(data, start, end - start);

            // A slice that looks like text is Base64-decoded, while a binary slice such as raw
            // certificate bytes is returned as it is.
            if (!IsBinary(data)) {
                data = Base64Decode(data);
            }

            return data;   
        }

        internal static bool CertificatesEqual(byte[] first, byte[] second) {
            // Both inputs pass through PemDecodeCertificate first, so armored and raw forms are
            // both reduced to decoded bytes before ByteBuffer.a compares them.
            return ByteBuffer.a(PemDecodeCertificate(first), PemDecodeCertificate(second));
        }

        internal static bool BytesEqual(byte[] first, byte[] second) {
            // Two nulls count as equal, and one null never equals an array, even an empty one.
            if (first == null && second == null) {
                return true;
            }
            else if (first == null || second == null || first.Length != second.Length) {
                return false;
            }
            else {
                for (int i = 0; i < first.Length; i++) {
                    if (first[i] != second[i]) {
                        return false;
                    }
                }

                return true;
            }
        }

        /// <summary>
        /// Each character of delimiters is a delimiter of its own. For example, Split("a, b,,c",
        /// ",", true) gives "a","b","c", and with keepEmpty it gives "a","b","","c". The piece
        /// after the last delimiter is added only when characters follow it, so "a,b," yields two
        /// pieces even with keepEmpty. A trailing piece that trims to empty is still added.
        /// </summary>
        public static string[] Split(string text, string delimiters,
                                    bool trim, bool keepEmpty) {
            // Null or empty text gives an empty array before delimiters is ever used.
            if (text == null || text.Length == 0) return new string[0];

            char[] chars = text.ToCharArray();
            char[] delims = delimiters.ToCharArray();
            ibp41d parts = new ibp41d();
            int start = 0;
            int pos = 0;

            for (; pos < chars.Length; pos++) {
                for (int d = 0; d < delims.Length; d++) {
                    if (chars[pos] == delims[d]) {
                        int from = start;
                        int to = pos;

                        if (trim) {
                            while (from < to && char.IsWhiteSpace(chars[from])) from++;
                            while (from < to && char.IsWhiteSpace(chars[to - 1])) to--;
                        }

                        if (from != to || keepEmpty) {
                            parts.Add(Substring(text, from, to));
                        }

                        start = pos + 1;
                        break;
                    }
                }
            }

            if (start < text.Length) {
                parts.Add(trim ? Substring(text, start).Trim() : Substring(text, start));
            }

            return (string[])parts.ToArray(typeof(String));
        }

        public static string[] Split(string text, string delimiters, bool trim) {
            return Split(text, delimiters, trim, false);
        }

        public static string[] Split(string text, String delimiters) {
            return Split(text, delimiters, false);
        }

        public static string Capitalize(String text) {
            String first = Substring(text, 0, 1);
            return first.ToUpper() + Substring(text, 1);
        }

        /// <summary>
        /// Packs value big-endian into length bytes, runs them through format 8 and turns the
        /// result into a string with the system default encoding.
        /// </summary>
        internal static string EncodeLong(long value, int length) {
            byte[] data = LongToBytes(value, length);
            return DefaultString(Encode(8, data));
        }

        internal static string EncodeLong(long value, int length, bool option) {
            return DefaultString(ibp41i6.a(LongToBytes(value, length), option));
        }

        public static char CharAt(ibp41a builder, int index) {
            return builder.d(index);
        }
        public static string Substring(ibp41a builder, int start, int end) {
            return builder.a(start, end - start);
        }
        public static string Substring(ibp41a builder, int start) {
            return Substring(builder, start, builder.a());
        }
        public static string Substring(string text, int start) {
            return text.Substring(start);
        }
        /// <summary>
        /// Unlike string.Substring, the third argument is an end index and is not counted, so
        /// Substring("header", 1, 3) gives "ea".
        /// </summary>
        public static string Substring(string text, int start, int end) {
            return text.Substring(start, end - start);
        }
        public static bool EqualsIgnoreCase(string first, String second) {
            // Uses a culture-aware comparison that ignores case; two nulls compare as equal.
            return String.Compare(first, second, true) == 0;
        }

        internal static string GetString(byte[] data, int offset, int length, String charset) {
            try {
                // A null or empty charset means ASCII here, whereas GetBytes uses the system
                // default encoding for the same input. An unknown name throws inside GetEncoding
                // and comes out as LibraryException.
                Encoding encoding = charset == null || charset.Length == 0 ? Encoding.ASCII : System.Text.Encoding.GetEncoding(charset);
                return encoding.GetString(data, offset, length);
            }
            catch (Exception error) {
                throw new LibraryException(error);
            }
        }

        internal static string GetString(byte[] data, String charset) {
            try {
                Encoding encoding = (charset == null || charset.Length == 0) ? Encoding.ASCII : System.Text.Encoding.GetEncoding(charset);
                return encoding.GetString(data, 0, data.Length);
            } catch (Exception error) {
                throw new LibraryException(error);
            }
        }

        internal static string DefaultString(byte[] data) {
            return Encoding.Default.GetString(data, 0, data.Length);
        }

        internal static string DefaultString(byte[] data, int offset, int length) {
            return Encoding.Default.GetString(data, offset, length);
        }

        internal static string Latin1String(byte[] data) {
            return Latin1String(data, 0, data.Length);
        }

        internal static string Latin1String(byte[] data, int offset, int length) {
            // On Windows CE ASCII is used instead of Latin-1, so bytes above 127 do not round-trip
            // there.
            if (Environment.OSVersion.Platform == PlatformID.WinCE) {
                return Encoding.ASCII.GetString(data, offset, length);
            }
            else {
                return GetString(data, offset, length, TextUtil.Latin1);
            }
        }

        internal static byte[] GetBytes(string text, String charset) {
            try {
                if (charset == null || charset.Length == 0) return Encoding.Default.GetBytes(text);
                return Encoding.GetEncoding(charset).GetBytes(text);
            }
            catch (Exception error) {
                throw new LibraryException(error);
            }


        }

        internal static byte[] DefaultBytes(string text) {
            return Encoding.Default.GetBytes(text);
        }

        internal static byte[] Latin1Bytes(string text) {
            if (Environment.OSVersion.Platform == PlatformID.WinCE) {
                return Encoding.ASCII.GetBytes(text);
            }
            else {
                return GetBytes(text, TextUtil.Latin1);
            }
        }

        internal static byte[] Utf8Bytes(string text) {
            return Encoding.UTF8.GetBytes(text);
        }

        internal static string ToHex(int value) {
            return value.ToString("X");
        }

        internal static long ParseHexInt(string text) {
            // Parses as a 32-bit value and then widens it, so "FF" gives 255 and "FFFFFFFF" gives
            // -1. More than 8 digits overflows.
            return Int32.Parse(text, NumberStyles.HexNumber);
        }

        internal static long ParseHexLong(string text) {
            // Parses a full 64-bit value, so "FFFFFFFF" gives 4294967295 here. A "0x" prefix is
            // not accepted by either parser.
            return Int64.Parse(text, NumberStyles.HexNumber);
        }

        internal static char[] ToNullTerminatedChars(String text) {
            // For example, "ab" becomes {'a', 'b', '\0'}.
            return (text + "\0").ToCharArray();
        }

        public static long ReadLong(byte[] data, int offset, int length) {
            long result = 0;

            // Stops at the end of data, so a range that runs past it is read only as far as the
            // bytes go. For example, {1,2,3} with offset 1 and length 4 gives 0x0203.
            for (; length > 0 && offset < data.Length; length--) {
                result = (result << 8) | (data[offset++] & 0xff);
            }

            return result;
        }

        public static long ReadLongLittleEndian(byte[] data, int offset, int length) {
            long result = 0;

            // Reads from the highest index down to offset, so {0x34, 0x12} gives 0x1234.
            for (; length > 0 && (offset + length) <= data.Length; length--) {
                result = (result << 8) | (data[offset + length - 1] & 0xff);
            }

            return result;
        }
        public static byte[] LongToBytes(long value, int length) {
            byte[] result = new byte[length];
            WriteLong(value, result, 0, length);

            return result;
        }

        public static void WriteLong(long value, byte[] buffer, int offset, int length) {
            
            // Fills the range from its last byte back to offset with the low bytes of value. For
            // example, 0x0102 with length 3 writes {0x00, 0x01, 0x02}.
            for (int i = offset + length - 1; i >= offset; i--, value >>= 8) {
                buffer[i] = (byte)(value & 0xff);
            }
        }

        public static void WriteLongLittleEndian(long value, byte[] buffer, int offset, int length) {

            // Writes the same low bytes in the opposite order, so 0x0102 with length 3 writes
            // {0x02, 0x01, 0x00}.
            for (int i = offset, last = offset + length - 1; i <= last; i++, value >>= 8) {
                buffer[i] = (byte)(value & 0xff);
            }
        }

        public static string Join(String[] values, String separator) {
            ibp41a builder = new ibp41a();

            // The separator goes between items only; a null item adds nothing but its separator.
            for (int i = 0; i < values.Length; i++) {
                builder.a(values[i] + (i < values.Length - 1 ? separator : ""));
            }

            return builder.b();
        }

        // Names the callers use.
        public static string a(string text, int start, int end) { return Substring(text, start, end); }
        public static string a(string text, int start) { return Substring(text, start); }
        public static string a(ibp41a builder, int start, int end) { return Substring(builder, start, end); }
        public static string a(ibp41a builder, int start) { return Substring(builder, start); }
        public static char b(ibp41a builder, int index) { return CharAt(builder, index); }
        public static string[] a(string text, string delimiters, bool trim) { return Split(text, delimiters, trim); }
        public static string[] c(string text, string delimiters) { return Split(text, delimiters); }
        public static string a(string[] values, string separator) { return Join(values, separator); }
        public static bool b(string first, string second) { return EqualsIgnoreCase(first, second); }
        /// <summary>
        /// a compares certificates after decoding them, while b compares raw bytes.
        /// </summary>
        internal static bool a(byte[] first, byte[] second) { return CertificatesEqual(first, second); }
        internal static bool b(byte[] first, byte[] second) { return BytesEqual(first, second); }
        internal static string a(byte[] data, int offset, int length, string charset) { return GetString(data, offset, length, charset); }
        internal static string a(byte[] data, string charset) { return GetString(data, charset); }
        internal static byte[] a(string text, string charset) { return GetBytes(text, charset); }
        internal static string a(byte[] data) { return DefaultString(data); }
        internal static string b(byte[] data) { return Latin1String(data); }
        internal static string d(byte[] data, int offset, int length) { return Latin1String(data, offset, length); }
        internal static byte[] d(string text) { return Utf8Bytes(text); }
        internal static byte[] d(byte[] data) { return NotNull(data); }
        internal static byte[] e(string text) { return Latin1Bytes(text); }
        internal static byte[] f(string text) { return DefaultBytes(text); }
        /// <summary>
        /// a reads little-endian, b reads big-endian, and e reads a big-endian int.
        /// </summary>
        internal static long a(byte[] data, int offset, int length) { return ReadLongLittleEndian(data, offset, length); }
        internal static long b(byte[] data, int offset, int length) { return ReadLong(data, offset, length); }
        internal static void a(long value, byte[] buffer, int offset, int length) { WriteLongLittleEndian(value, buffer, offset, length); }
        internal static void b(long value, byte[] buffer, int offset, int length) { WriteLong(value, buffer, offset, length); }
        internal static int e(byte[] data, int offset, int length) { return ReadInt(data, offset, length); }
        internal static string a(int value) { return ToHex(value); }
        internal static string c(int value) { return ToHexByte(value); }
        internal static byte[] a(int value, int length) { return IntToBytes(value, length); }
        internal static string b(long value, int length) { return EncodeLong(value, length); }
        internal static string a(long value, int length, bool option) { return EncodeLong(value, length, option); }
        internal static string a(int format, string text) { return Encode(format, text); }
        internal static string a(int format, string text, bool option) { return Encode(format, text, option); }
        internal static byte[] a(int format, byte[] data) { return Encode(format, data); }
        internal static byte[] a(int format, byte[] data, bool option) { return Encode(format, data, option); }
        internal static byte[] a(int format, byte[] data, int offset, int length) { return Encode(format, data, offset, length); }
        internal static string b(int format, string text) { return Decode(format, text); }
        internal static byte[] b(int format, byte[] data) { return Decode(format, data); }
        internal static byte[] b(int format, byte[] data, int offset, int length) { return Decode(format, data, offset, length); }
        internal static char[] a(string text) { return ToNullTerminatedChars(text); }
        /// <summary>
        /// b parses a full 64-bit hex value, while c parses a 32-bit one.
        /// </summary>
        internal static long b(string text) { return ParseHexLong(text); }
        internal static long c(string text) { return ParseHexInt(text); }
        internal static bool c(byte[] data) { return IsBinary(data); }
        internal static byte[] c(byte[] data, string label) { return PemEncode(data, label); }
        internal static byte[] f(byte[] data, int offset, int length) { return Base64Encode(data, offset, length); }
        internal static byte[] h(byte[] data, int offset, int length) { return Copy(data, offset, length); }
        internal static byte[] h(byte[] data) { return Copy(data); }
        internal static byte[] g(byte[] data) { return Base64Decode(data); }
        internal static string g(string text) { return Capitalize(text); }
        internal static string h(string text) { return NotNull(text); }
        internal static byte[] encode(string text) { return DefaultBytes(text); }
        /// <summary>
        /// Compares case-insensitively, like b(string, string).
        /// </summary>
        internal static bool equals(string first, string second) { return EqualsIgnoreCase(first, second); }
    }
}
