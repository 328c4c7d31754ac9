/*
 * Makes the current thread act as another Windows account. Impersonate logs the account on to get
 * a token and starts impersonation with it. Revert undoes the impersonation and closes the token.
 * Revert runs first in Impersonate and again from the finalizer, so at most one token is held at a
 * time.
 */
using System;
using System.Security.Principal;
using nsoftware.Sys.Internal.Public;

namespace nsoftware.core {

    class Impersonator {
        private IntPtr token = IntPtr.Zero;
        private WindowsImpersonationContext context;

        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        internal static extern bool CloseHandle(IntPtr handle);

        [System.Runtime.InteropServices.DllImport("advapi32.dll", SetLastError = true)]
        public static extern bool LogonUser(String userName, String domain, String password, int logonType, int logonProvider, out IntPtr token);


        ~Impersonator() {
            Revert();
        }


        internal void Impersonate(String userName, String password) {
            Revert();
            String domain = "";
            // A name such as DOMAIN\name is split at the first backslash; without a backslash the
            // domain stays empty.
            int separator = userName.IndexOf("\\");
            if (separator > -1) {
                domain = userName.Substring(0, separator);
                userName = userName.Substring(separator + 1);
            }
            LogonUser(userName, domain, password, 3, 0, out token);
            if (token == IntPtr.Zero) {
                throw new ibp41g();
            }
            context = WindowsIdentity.Impersonate(token);
        }


        internal void Revert() {
            if (context != null) {
                context.Undo();
            }
            context = null;
            if (token != IntPtr.Zero) {
                CloseHandle(token);
            }
            token = IntPtr.Zero;
        }
    }
}
