using System;
using System.Text;

namespace nsoftware.core {
    // Charset settings of a component: the charset mode and the charset
    // that received text is decoded with.
    internal class ibp41ft {
        // Decode as UTF-8 (rather than the system code page) when no charset is set.
        private bool utf8ByDefault;
        private int mode = 0;
        private string charset = "";

        internal ibp41ft(bool utf8ByDefault) {
            this.utf8ByDefault = utf8ByDefault;
        }

        internal int a() {
            return mode;
        }

        internal void a(int value) {
            mode = value;
        }

        internal string b() {
            return charset;
        }

        internal void b(string value) {
            charset = value == null ? "" : value;
        }

        // Decodes received bytes with the charset in force.
        internal string a(byte[] data) {
            if (data == null) return null;
            if (charset.Length > 0) {
                return ibp41i.GetString(data, charset);
            }
            if (mode == 1) {
                return Encoding.GetEncoding(932).GetString(data, 0, data.Length);
            }
            return utf8ByDefault ? Encoding.UTF8.GetString(data, 0, data.Length) : ibp41i.DefaultString(data);
        }
    }
}
