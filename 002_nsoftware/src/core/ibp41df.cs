/*
 * Opens a named system certificate store with the given flags and returns its handle; if opening
 * fails, throws LibraryException 271 with the system error text.
 */
using System;
using nsoftware.Sys.Internal.Public;

namespace nsoftware.core {
	internal class ibp41df {
		private const int CERT_STORE_PROV_SYSTEM = 10;

		internal static IntPtr a(int flags, string storeName) {
			IntPtr hStore = nsoftware.Sys.Internal.Public.ibp41i.a(CERT_STORE_PROV_SYSTEM, 0, IntPtr.Zero, flags, storeName);
			if (hStore == IntPtr.Zero) {
				string err = "Cannot open certificate store: " + ibp41v.b();
				throw new LibraryException(271, err);
			}
			return hStore;
		}
	}
}
