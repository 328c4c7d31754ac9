using System;

namespace nsoftware.core {
    // Root of the text helpers (TextUtil, header and authentication encoders):
    // the constants they share.
    internal class ibp41x {
        // Empty string.
        internal static string c = "";
        // Empty byte array.
        internal static byte[] ho = new byte[0];
        // Folding whitespace of header lines: space and tab.
        internal static byte[] j = new byte[] { 32 };
        internal static byte[] k = new byte[] { 9 };
        // Line break.
        internal static byte[] l = new byte[] { 13, 10 };
    }
}
