using System;
using System.Text;

namespace nsoftware.core {
    // Charset settings of a component (the charset mode, the decode/encode
    // charsets and the header encoding) under the names the components use.
    internal class ibp41ft : HeaderEncoder {
        internal ibp41ft(bool detectMode) : base(detectMode) {
        }

        internal int a() {
            return GetMode();
        }

        internal void a(int value) {
            SetMode(value);
        }

        internal string b() {
            return GetCharset();
        }

        internal void b(string value) {
            SetCharset(value);
        }

        // Decodes received bytes with the charset in force.
        internal string a(byte[] data) {
            return data == null ? null : DecodeText(data);
        }

        // Encodes text to send with the charset in force.
        internal byte[] a(string text) {
            return EncodeText(text);
        }

        // A header line "name: value", the value encoded and folded at maxLength.
        internal string a(string name, string value, int maxLength) {
            return EncodeHeader(name, value, maxLength);
        }
    }
}
