/*
 * Parses one configuration string in the constructor into a name, an optional value, a query flag
 * and an optional bracket index. The accessors then convert the stored value to a bool, int or
 * long on demand, and wrap a conversion failure in a LibraryException with code 202.
 * ComponentBase.Config builds one of these for each call and dispatches on NameIs.
 */
using System;

namespace nsoftware.core
{
    // Configuration setting of the form name=value; without a value it is a query.
    internal class ConfigSetting {
        private string name;
        private string value;
        private bool isQuery;
        /// <summary>
        /// Stays at -1 when the name has no '['.
        /// </summary>
        private int index = -1;
        public ConfigSetting(string text) {
            int separator, start, end, close;
            // Null or empty text leaves name and value null and isQuery false.
            if (text == null || text.Length == 0) return;
            separator = text.IndexOf("=");
            // Only the first '=' splits, so "a=b=c" gets the value "b=c". Text with no '=' is a
            // query and has no value.
            isQuery = (separator == -1);
            if (isQuery) {
                name = text.Trim();
            } else {
                name = TextUtil.a(text, 0, separator).Trim();
                // When '=' is the last character, the value is "".
                value = separator < text.Length - 1 ? TextUtil.a(text, separator + 1).Trim() : "";
                start = value.IndexOf("\"") + 1;
                end = value.LastIndexOf("\"");
                // For example, "\"abc\"" gives start 1 and end 4. With no quotes, start becomes 0
                // and end -1, and then end is set to the length. A lone leading quote, as in
                // "\"ab", gives end 0, which is below start 1, so end becomes the length, 3.
                if (start > 0 && end < start) end = value.Length;
                if (start < 0) start = 0;
                if (end < 0) end = value.Length;
                value = TextUtil.a(value, start, end);
            }

            // Search for an indexer.
            separator = name.IndexOf("[");
            // For example, "key[2]" gives separator 3, close 5 and index 2. The int.Parse call is
            // not wrapped, so its exception leaves the constructor uncaught.
            if (separator != -1) {
                close = name.IndexOf("]", separator);
                // A missing ']' makes close the name's length.
                if (close < 0) close = name.Length;
                if (close != separator) index = int.Parse(TextUtil.a(name, separator + 1, close));
                name = TextUtil.a(name, 0, separator) + (close == name.Length ? "" : TextUtil.a(name, close + 1));
            }
        }
        internal bool IsQuery() {
            return isQuery;
        }

        internal bool NameIs(string candidate) {
            return TextUtil.b(name, candidate);
        }

        internal string GetName() {
            return name;
        }

        internal string GetRawValue() {
            return value;
        }

        internal string GetValue() {
            return value;
        }

        internal bool GetBoolValue() {
            // "1" and "0" must match exactly, while the words go through TextUtil.b. For a query
            // setting value is null, so this line throws NullReferenceException.
            if (value.Equals("1") || TextUtil.b(value, "yes") || TextUtil.b(value, "true")) {
                return true;
            }
            else if (value.Equals("0") || TextUtil.b(value, "no") || TextUtil.b(value, "false")) {
                return false;
            }
            else {
                throw new LibraryException(202, "Error parsing boolean value \"" + name + "\": [" + value + "]");
            }
        }
        internal int GetIntValue() {
            string text = value.Trim();
            try {
                // Text starting with "0x" or "0X" goes through TextUtil.c and is cast to int, and
                // any other text goes through int.Parse. Every failure is rethrown as error 202
                // with the trimmed text.
                return text.StartsWith("0x") || text.StartsWith("0X") ?
                    (int)TextUtil.c(TextUtil.a(text, 2)) : int.Parse(text);
            } catch (Exception) {
                throw new LibraryException(202, "Error parsing integer value \"" + name + "\": [" + text + "]");
            }
        }
        internal long GetLongValue() {
            try {
                // There is no Trim here, but the constructor has already trimmed value.
                return value.StartsWith("0x") || value.StartsWith("0X") ?
                    TextUtil.b(TextUtil.a(value, 2)) : long.Parse(value);
            } catch (Exception) {
                throw new LibraryException(202, "Error parsing long value \"" + name + "\": [" + value + "]");
            }
        }

        // Names the callers use.
        internal bool a() {
            return IsQuery();
        }
        internal bool a(string candidate) {
            return NameIs(candidate);
        }
        internal bool NameEquals(string candidate) {
            return NameIs(candidate);
        }
        internal int b() {
            return GetIntValue();
        }
        internal string c() {
            return GetValue();
        }
        internal bool d() {
            return GetBoolValue();
        }
        internal long e() {
            return GetLongValue();
        }
        internal string f() {
            return GetRawValue();
        }
    }
}
