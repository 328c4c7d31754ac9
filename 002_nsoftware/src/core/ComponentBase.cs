/*
 * Shared base for the component classes, holding static text and byte constants, process-wide
 * security API flags and a Mono check made once per process. Each instance needs a non-null sync
 * object and keeps its own charset settings and pending errors. Config turns a string into a
 * ConfigSetting and hands it to the virtual cw, which reads or writes the matching setting.
 * SetError keeps the first error until ThrowPendingErrors throws and clears it, while ReportError
 * passes an error to the overridable bz hook. The short-named members at the end only forward to
 * the full-named ones.
 */
using System;
using System.Configuration;
using System.Text;
using ComponentBase = nsoftware.core.ibp41d4;

namespace nsoftware.core
{
    // Base for the component classes.
    internal class ibp41d4 : IDisposable {
        /// <summary>
        /// Set once by the static constructor when the Mono.Runtime type resolves; read through
        /// IsMono and ib.
        /// </summary>
        protected static bool runningOnMono;

        // Static data...
        public static byte[] EmptyBytes = new byte[0];
        public static char[] EmptyChars = new char[0];
        public static string Empty = "";
        public static string CR = "\r";
        public static string LF = "\n";
        public static string CRLF = CR + LF;
        public static string Colon = ":";
        public static string EmptyValue = "";
        public static byte[] CRBytes = new byte[] { 13 };
        public static byte[] LFBytes = new byte[] { 10 };
        public static byte[] CRLFBytes = new byte[] { 13, 10 };
        public static byte[] DoubleCRLFBytes = new byte[] { 13, 10, 13, 10 };
        public static string LineBreak = CRLF;
        /// <summary>
        /// Static field initializers run in textual order, so LineBreak, and the CR and LF it is
        /// built from, must stay declared above this line or TextUtil.f would be given null.
        /// </summary>
        public static byte[] LineBreakBytes = TextUtil.f(LineBreak);
        public static string PathSeparator = "\\";

        // Security API settings...
        public static bool UsePlatformSecurityApi = true;
        /// <summary>
        /// Both flags are static, so a Config call on any instance, or a write through q or r,
        /// changes them for every component in the process.
        /// </summary>
        public static bool UseFipsCompliantApi = false;

        static ibp41d4()
        {
            runningOnMono = false;
            try {
                // The result is discarded and any exception is swallowed, because an exception
                // escaping a static constructor would leave the type unusable for the rest of the
                // process.
                ConfigurationSettings.GetConfig("");
            }
            catch (Exception) {
            }
            // Type.GetType with only a name returns null for an unknown type instead of throwing,
            // so on other runtimes the flag simply stays false.
            if (Type.GetType("Mono.Runtime") != null) {
                runningOnMono = true;
            }
        }

        public static bool IsMono() {
            return runningOnMono;
        }

        public bool flag = false;
        protected internal ibp41ft charsetSettings = new ibp41ft(false);
        protected internal LibraryException lastError = null;
        /// <summary>
        /// Thrown by ThrowPendingErrors only after lastError has been handled; SetError never
        /// writes it.
        /// </summary>
        protected internal LibraryException deferredError = null;

        protected internal bool disposed = false;
        protected internal object syncRoot = null;

        // Constructors...
        protected internal ibp41d4(object synchronizationObject) {
            // The sync object is checked first, so a null argument fails with error 202 before any
            // charset setting is made. GetDefaultCharsetMode is virtual, so an override runs here
            // before the derived constructor body has run.
            SetSyncRoot(synchronizationObject);
            SetCharsetMode(GetDefaultCharsetMode());
        }
        public object GetSyncRoot() {
            return syncRoot;
        }
        public void SetSyncRoot(object synchronizationObject) {
            if (synchronizationObject == null) {
                throw new LibraryException(202, "Synchronization object cannot be null.");
            }

            syncRoot = synchronizationObject;
        }
        // Charset mode 1 is used when the default code page is 932.
        protected internal virtual int GetDefaultCharsetMode() {
            // For example, code page 932 gives mode 1, and any other code page, such as 1252,
            // gives mode 0.
            if (Encoding.Default.CodePage == 932) {
                return 1;
            } else {
                return 0;
            }
        }

        ~ibp41d4()
        {
            // The finalizer also runs after an explicit Dispose, because Dispose does not suppress
            // it; by then disposed is true, so c7 receives false.
            Dispose();
        }
        // Changes & Notifications...
        public void Dispose() {
            try {
                // c7 gets true only on the first call. The finally block marks the object disposed
                // even if an override of c7 throws.
                c7(!disposed);
            } finally {
                disposed = true;
            }
        }

        // Overridable Methods...
        public virtual void c7(bool firstTime)
        {
        }
        public virtual void bp(bool state)
        {
        }

        // Modifiers...
        public virtual void SetCharsetMode(int mode) {
            charsetSettings.a(mode);
        }
        public virtual int GetCharsetMode() {
            return charsetSettings.a();
        }

        public virtual void SetCharset(string charset) {
            charsetSettings.b(charset);
        }
        public virtual string GetCharset() {
            return charsetSettings.b();
        }

        // Other public methods...
        public virtual void SetError(Exception error) { 
            // A null argument clears the pending error. Otherwise only the first error is kept
            // until it is thrown, and an exception that is not a LibraryException is wrapped in
            // one.
            if (error == null) {
                lastError = null;
            } else if (lastError == null) {
                lastError = error is LibraryException ? (LibraryException)error : new LibraryException(error);
            }
        }

        protected internal void ThrowPendingErrors() {
            if (lastError != null) {
                try {
                    // Throwing inside try with the field cleared in finally means each error is
                    // thrown only once. Because lastError is thrown first, deferredError stays
                    // pending until the next call.
                    throw lastError;
                } finally {
                    lastError = null;
                }
            }

            if (deferredError != null) {
                try {
                    throw deferredError;
                } finally {
                    deferredError = null;
                }
            }
        }
        protected internal virtual string cw(ConfigSetting setting)
        {
            if (setting.NameIs("UsePlatformSecurityAPI")) {
                if (!setting.IsQuery()) {
                    // GetBoolValue throws error 202 for any text other than 1, 0, yes, no, true or
                    // false.
                    UsePlatformSecurityApi = setting.GetBoolValue();
                } else {
                    // Concatenating a bool gives "True" or "False", so a query on the default
                    // state returns "True".
                    return ComponentBase.Empty + UsePlatformSecurityApi;
                }
            }
            else if (setting.NameIs("UseFIPSCompliantAPI")) {
                if (!setting.IsQuery()) {
                    UseFipsCompliantApi = setting.GetBoolValue();
                } else {
                    return ComponentBase.Empty + UseFipsCompliantApi;
                }
            }
            else if (setting.NameIs("charset") || setting.NameIs("encoding")) {
                if (!setting.IsQuery()) {
                    SetCharset(setting.GetValue());
                } else {
                    return GetCharset();
                }
            } else if (setting.NameIs("charsetmode")) {
                if (!setting.IsQuery()) {
                    SetCharsetMode(setting.GetIntValue());
                } else {
                    return ComponentBase.Empty + GetCharsetMode();
                }
            } else {
                // Names are matched through ConfigSetting.NameIs, and every unmatched name throws
                // error 202.
                throw new LibraryException(202, "Unknown config property name \"" + setting.GetName() + "\".");
            }
            // A set returns the empty string, and only a query returns a value. For example,
            // "charsetmode=1" returns "", and then "charsetmode" returns "1".
            return ComponentBase.Empty;
        }
        public string Config(string setting)
        {
            return cw(new ConfigSetting(setting));
        }

        public void ReportError(LibraryException error) {
            if (error != null) {
                // A null error is reported as code 0 with the text "OK".
                bz(error.b(), error.a());
            } else {
                bz(0, "OK");
            }
        }
        public virtual void bz(int code, string description)
        {
        }

        public int StringLength(string text) {
            return text.Length;
        }
        public virtual int CompareStrings(string first, string second) {
            // This is equality only, not an ordering: ("a","b") and ("b","a") both give -1. A null
            // first argument throws.
            return first.Equals(second) ? 0 : -1;
        }
        public virtual int ComparePrefix(string first, string second, int count) {
            // Returns 1 without comparing when either string is shorter than count, so
            // ("ab","abc",3) gives 1. Otherwise TextUtil.a(…, 0, count) is applied to both strings
            // and its results are compared.
            if (first.Length < count || second.Length < count) return 1;
            return TextUtil.a(first, 0, count).Equals(TextUtil.a(second, 0, count)) ? 0 : 1;
        }
        public int ParseInt(string text)
        {
            try {
                // Every parse failure becomes 0, so "12x", null and "2147483648" (overflow) all
                // return 0, the same as "0".
                return int.Parse(text);
            } catch (Exception) {
                return 0;
            }
        }


        // Names the callers use.
        public static byte[] b { get { return EmptyBytes; } }
        public static string hx { get { return Empty; } }
        public static string hz { get { return CRLF; } }
        public static string h { get { return Colon; } }
        public static byte[] j { get { return CRBytes; } }
        public static byte[] k { get { return LFBytes; } }
        public static byte[] l { get { return CRLFBytes; } }
        public static byte[] m { get { return DoubleCRLFBytes; } }
        public static bool q { get { return UsePlatformSecurityApi; } set { UsePlatformSecurityApi = value; } }
        public static bool r { get { return UseFipsCompliantApi; } set { UseFipsCompliantApi = value; } }

        // Licence-check switch read by every component constructor: the
        // runtime licence check always applies.
        public static bool a() {
            return false;
        }
        public static bool IsLicenseCheckDisabled() {
            return a();
        }

        /// <summary>
        /// Unlike SetSyncRoot and e, this setter assigns syncRoot directly, with no null check.
        /// </summary>
        protected internal object x { get { return syncRoot; } set { syncRoot = value; } }
        /// <summary>
        /// Unlike SetError, which keeps the first error, this setter replaces any pending error at
        /// once.
        /// </summary>
        protected internal LibraryException u { get { return lastError; } set { lastError = value; } }
        protected internal ibp41ft t { get { return charsetSettings; } }

        public void e(object synchronizationObject) {
            SetSyncRoot(synchronizationObject);
        }
        public object dd() {
            return GetSyncRoot();
        }
        public void d(Exception error) {
            SetError(error);
        }
        protected internal void dh() {
            ThrowPendingErrors();
        }
        // Fires the error event for an error that does not stop the work.
        protected internal void g(LibraryException error) {
            ReportError(error);
        }
        public string bj(string setting) {
            return Config(setting);
        }
        public int bl(string text) {
            return StringLength(text);
        }
        public int i(string first, string second) {
            return CompareStrings(first, second);
        }
        public int a(string first, string second, int count) {
            return ComparePrefix(first, second, count);
        }
        public int bk(string text) {
            return ParseInt(text);
        }
        public void bi(string charset) {
            SetCharset(charset);
        }
        /// <summary>
        /// Exposes to subclasses the same flag that IsMono returns.
        /// </summary>
        protected static bool ib { get { return runningOnMono; } }
    }
}
