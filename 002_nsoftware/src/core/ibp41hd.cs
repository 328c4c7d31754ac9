/*
 * Holds one key-container provider handle and one imported key handle. a(providerName,
 * containerName, flags) acquires the provider as PROV_RSA_FULL, and a(keyBlob, flags) imports a
 * key into it, so the provider must be acquired first. c releases both handles, and the finalizer
 * calls it too.
 */
using System;
using nsoftware.Sys.Internal.Public;

namespace nsoftware.core {
	internal class ibp41hd {
		private const uint PROV_RSA_FULL = 1;
		private const uint CRYPT_NEWKEYSET = 0x8;
		private const uint CRYPT_DELETEKEYSET = 0x10;
		private const int NTE_BAD_KEYSET = unchecked((int)0x80090016);

		IntPtr provider = IntPtr.Zero;
		IntPtr key = IntPtr.Zero;

		internal ibp41hd() {
			provider = IntPtr.Zero;
			key = IntPtr.Zero;
		}

		~ibp41hd() {
			c();
		}

		internal void c() {
			ReleaseProvider();
			DestroyKey();
		}

		private void ReleaseProvider() {
			if (provider != IntPtr.Zero) {				
				nsoftware.Sys.Internal.Public.ibp41i.amu(provider, 0);
				provider = IntPtr.Zero;
			}
		}

		private void DestroyKey() {
			if (key != IntPtr.Zero) {
				nsoftware.Sys.Internal.Public.ibp41i.amw(key);
				key = IntPtr.Zero;
			}
		}

		internal void a(string providerName, string containerName, uint flags) {
			string err;

			// Handles from any earlier acquisition are released first, so the object never holds
			// more than one provider and key.
			c();

			if (providerName != null && providerName.Length == 0)
				providerName = null;

			uint providerType = PROV_RSA_FULL;

			if (nsoftware.Sys.Internal.Public.ibp41i.amt(ref provider, containerName, providerName, providerType, flags))
				return;

			//If the container was not found try to create a new one.
			if ((flags & CRYPT_DELETEKEYSET) != CRYPT_DELETEKEYSET) {
				if (ibp41v.a() == NTE_BAD_KEYSET) {
					if (!nsoftware.Sys.Internal.Public.ibp41i.amt(ref provider, containerName, providerName, providerType, CRYPT_NEWKEYSET | flags)) {
						err = String.Format("Could not create new keyset: {0}", ibp41v.b());
						throw new LibraryException(221, err);
					}
				} else {
					err = String.Format("Could not acquire CSP: {0}", ibp41v.b());
					throw new LibraryException(221, err);
				}
			}
		}

		internal void a(byte[] keyBlob, uint flags) {		
			// A failed import throws ibp41li carrying the system error code.
			if (!nsoftware.Sys.Internal.Public.ibp41i.anb(provider, keyBlob, keyBlob.Length, IntPtr.Zero, flags, ref key)) {
				throw new ibp41li(ibp41v.a(), "Could not import key.");
			}
		}
	}
}
