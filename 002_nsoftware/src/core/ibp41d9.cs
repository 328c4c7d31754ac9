/*
 * Lists certificate stores, the certificates in a store, and the certificate chain of a chosen
 * certificate, and holds the settings used to open stores. When ibp41d4.q is set the work goes
 * through native enumeration calls; otherwise it reads registry keys or managed store classes.
 * Each method that lists items first replaces the shared StringWriter, then sends every found item
 * through the d or a report methods. Those methods notify the optional listener and append a
 * tab-separated line to the writer, whose text is returned.
 */
namespace nsoftware.core {
	using System;
	using System.IO;
	using System.Runtime.InteropServices;
	using Microsoft.Win32;
	using nsoftware.core.j2cs;

	internal class ibp41d9 : ibp41g0 {

		private nsoftware.Sys.Internal.Public.ibp41i.l storeCallback;
		private ibp41km certificate = new ibp41km();
		private j2cs.ibp41d certificateInfo = new j2cs.ibp41d();
		private int storeFlags = 1;
		private int keyLength = 1024;
		private int storeType = 0;
		private int validityTime = 365;
		private int keyType = 1;
		private int keyBits = 1024;
		private string comment = "";
		private string attributes = "";
		private string serialNumber = "";
		private string label = "";
		private string storePassword = ibp41d4.hx;
		private string subject = "";
		private string issuer = "";
		private string cspName = "Microsoft Base Cryptographic Provider v1.0";
		private byte[] storeName = TextUtil.f("MY");
		private string[] outputFormats = {""};
		private StringWriter output = null;
		private ITransferEvents listener = null;

		/// <summary>
		/// The owner becomes the event listener only if it implements ITransferEvents; otherwise
		/// results go to the returned text alone. The callback delegate is kept in a field and
		/// reused by both native store enumerations.
		/// </summary>
		internal ibp41d9(object owner, object parent) : base(parent) {
			if (owner is ITransferEvents) {
				listener = (ITransferEvents) owner;
			}
			storeCallback = new nsoftware.Sys.Internal.Public.ibp41i.l(OnStoreFound);
			Reset();
		}

		internal ibp41km j() {
			return certificate;
		}

		/// <summary>
		/// A null certificate clears the selection but leaves the previous certificateInfo in
		/// place.
		/// </summary>
		internal void a(ibp41km value) {
			certificate = value;
			if (value != null) {
				certificateInfo = value.ag();
			}
		}

		internal void a(int value) {
			storeType = value;
		}

		internal void a(byte[] value) {
			a(value, 0, value.Length);
		}

		/// <summary>
		/// The selected byte range is converted through TextUtil.h before it is stored as the store
		/// name.
		/// </summary>
		internal void a(byte[] value, int offset, int length) {
			storeName = TextUtil.h(value, offset, length);
		}

		internal void a(string value) {
			storePassword = value;
		}

		internal int f() {
			return validityTime;
		}

		internal void b(int value) {
			validityTime = value;
		}

		internal int g() {
			return keyLength;
		}

		internal void d(int value) {
			keyLength = value;
		}

		internal int i() {
			return keyType;
		}

		/// <summary>
		/// Only 1 and 2 are accepted; any other value throws error 202 and keeps the old key type.
		/// </summary>
		internal void c(int value) {
			if (!(value == 2 || value == 1)) {
				throw new LibraryException(202, "KeyType must be either 1 or 2.");
			}
			keyType = value;
		}

		internal string c() {
			return cspName;
		}

		internal void c(string value) {
			cspName = value;
		}

		/// <summary>
		/// Null becomes an empty string, so TextUtil.a always receives text.
		/// </summary>
		internal void b(string value) {
			if (value == null) {
				value = "";
			}
			serialNumber = TextUtil.a(8, value);
		}

		/// <summary>
		/// Each named setting is read when setting.a() is true and written otherwise; a write
		/// returns ibp41d4.hx. Names not handled here go to the base class. CertFriendlyName is
		/// read-only and yields ibp41d4.hx when no certificate is set.
		/// </summary>
		protected internal override string cw(ConfigSetting setting) {
			if (setting.a("CertValidityTime")) {
				if (setting.a()) {
					return ibp41d4.hx + f();
				} else {
					b(setting.b());
				}
			} else if (setting.a("CertKeyLength")) {
				if (setting.a()) {
					return ibp41d4.hx + g();
				} else {
					d(setting.b());
				}
			} else if (setting.a("CSP")) {
				if (setting.a()) {
					return c();
				} else {
					c(setting.c());
				}
			} else if (setting.a("CertKeyType")) {
				if (setting.a()) {
					return "" + i();
				} else {
					c(setting.b());
				}
			} else if (setting.a("CertFriendlyName")) {
				if (setting.a() && certificate != null) {
					return certificate.ad();
				}
			} else if (setting.a("CertificateOutputFormat")) {
				if (setting.a()) {
					return TextUtil.a(outputFormats, "|");
				} else {
					// The value is split on "|", so "A|B" becomes two formats; reading joins them
					// back the same way.
					outputFormats = TextUtil.a(setting.c(), "|", true);
				}
			} else if (setting.a("CertComment")) {
				if (setting.a()) {
					return comment;
				} else {
					comment = setting.c();
				}
			} else {
				return base.cw(setting);
			}
			return ibp41d4.hx;
		}

		internal void d() {
			Reset();
		}

		/// <summary>
		/// Clears the selected certificate and the store settings back to the "MY" store of type 0.
		/// </summary>
		private void Reset() {
			issuer = ibp41d4.hx;
			storeFlags = 65537;
			a((ibp41km) null);
			storeType = 0;
			storeName = TextUtil.f("MY");
			storePassword = ibp41d4.hx;
			subject = ibp41d4.hx;
			attributes = ibp41d4.hx;
			keyBits = 1024;
			// The serial number is seeded from the current tick count, formatted through
			// TextUtil.a with width 8.
			b("" + DateTime.Now.Ticks);
		}

		internal String h() {
			output = new StringWriter();
			if (ibp41d4.q) {
				// Store names arrive one at a time through OnStoreFound, which writes them to
				// output.
				bool ok = nsoftware.Sys.Internal.Public.ibp41i.a(65536, System.IntPtr.Zero, System.IntPtr.Zero, storeCallback);
				if (!ok) {
					dh();
					string message = String.Format("Error enumerating certificate stores: {0}", nsoftware.Sys.Internal.Public.ibp41v.b());
					throw new LibraryException(279, message);
				}
			} else {
				// The registry path returns the joined name list directly instead of output's
				// text.
				return ListRegistryStores(Registry.CurrentUser);
			}
			return output.ToString();
		}

		internal String l() {
			output = new StringWriter();
			if (ibp41d4.q) {
				bool ok = nsoftware.Sys.Internal.Public.ibp41i.a(131072, System.IntPtr.Zero, System.IntPtr.Zero, storeCallback);
				if (!ok) {
					dh();
					string message = String.Format("Error enumerating certificate stores: {0}", nsoftware.Sys.Internal.Public.ibp41v.b());
					throw new LibraryException(279, message);
				}
				return output.ToString();
			} else {
				return ListRegistryStores(Registry.LocalMachine);
			}
		}


		private String ListRegistryStores(Microsoft.Win32.RegistryKey root) {
			// A missing key gives ibp41d4.hx, meaning no stores were found.
			Microsoft.Win32.RegistryKey certificatesKey = root.OpenSubKey("Software\\Microsoft\\SystemCertificates");
			if (certificatesKey == null) {
				return ibp41d4.hx;
			}
			string result = ibp41d4.hx;
			string[] names = certificatesKey.GetSubKeyNames();
			for (int index = 0; index < names.Length; index++) {
				string name = TextUtil.g(names[index]);
				d(name);
				// Names are joined with CRLF only between entries, so names A and B give "A\r\nB".
				result = result + ((result.Length > 0) ? "\r\n" : ibp41d4.hx) + name;
			}
			return result;
		}

		internal String k() {
			output = new StringWriter();
			if (ibp41d4.q) {
				// Sends a null line to the listener and writes an empty line to output before the
				// records.
				d(null);
				// The selected certificate is swapped out while the loop builds a new ibp41km per
				// entry, and the finally block restores it even if enumeration throws.
				ibp41km stashed = certificate;
				try {
					certificate = null;
					ibp41fc store = new ibp41fc();
					store.c8(storeType, storeName, storePassword);
					int flags = 65537;
					nint current = System.IntPtr.Zero;
					nint previous = System.IntPtr.Zero;
					while (true) {
						dh();
						// Each call takes the previous context to return the next one; a zero
						// context ends the loop.
						current = store.a(flags, 0, previous);
						previous = current;
						if (current == System.IntPtr.Zero) {
							break;
						}
						dh();
						string certSubject = nsoftware.Sys.Internal.Public.ibp41l.c(current);
						string certIssuer = nsoftware.Sys.Internal.Public.ibp41l.i(current);
						string certSerial = nsoftware.Sys.Internal.Public.ibp41l.d(current);
						int propertySize = 0;
						// Only the size of property 6 is queried; a positive size is reported as
						// true in the last argument.
						nsoftware.Sys.Internal.Public.ibp41i.a(current, 6, System.IntPtr.Zero, ref propertySize);
						byte[] encoded = nsoftware.Sys.Internal.Public.ibp41l.o(current);
						encoded = TextUtil.c(encoded, "CERTIFICATE");
						certificate = new ibp41km(storeType, storeName, storePassword, certSubject);
						a(encoded, certSubject, certIssuer, certSerial, propertySize > 0);
					}
				} finally {
					certificate = stashed;
				}
			} else {
				try {
					IItemStore store = CreateStore();
					ibp41km[] certificates = store.di();
					foreach (ibp41km cert in certificates) {
						a(cert.r(), cert.w(), cert.i(), cert.o(), cert.u());
					}
				} catch (Exception ex) {
					throw new LibraryException(271, "Cannot open certificate store: " + ex.Message);
				}
			}
			return output.ToString();
		}

		private IItemStore CreateStore() {
			IItemStore store = null;
			if (ibp41d4.q) {
				store = new ibp41fc();
			} else {
				// Types 2 and 3 use Pkcs12CertStore, 6 and above use ibp41kq, and 0 and 1 use
				// ibp41iv. Types 4, 5 and negative values throw 271.
				if (storeType == 2 || storeType == 3) {
					store = new Pkcs12CertStore();
				} else if (storeType >= 6) {
					store = new ibp41kq();
				} else if (storeType == 0 || storeType == 1) {
					store = new ibp41iv();
				} else {
					throw new LibraryException(271, "Store type not supported.");
				}
			}
			store.c8(storeType, storeName, storePassword);
			return store;
		}

		internal string e() {
			string message;
			nint keyList = System.IntPtr.Zero;

			// A certificate must be selected, for example by a(ibp41km), before the chain can be
			// built.
			if (certificate == null) {
				message = "A certificate must be specified prior to this operation.";
				throw new LibraryException(272, message);
			}
			output = new StringWriter();
			if (ibp41d4.q) {
				d(null);
				try {
					nint context = certificate.h();
					// Returning here still runs the finally block, which skips the release because
					// keyList is still zero.
					if (context == System.IntPtr.Zero) {
						return "";
					}

					// Failures of this call (ibp41f) are rethrown as error 274 and keep the
					// original exception.
					try {
						keyList = nsoftware.Sys.Internal.Public.ibp41ab.i(context);
					} catch (nsoftware.Sys.Internal.Public.ibp41f err) {
						throw new LibraryException(err, 274, err.Message);
					}

					nint group = nsoftware.Sys.Internal.Public.ibp41ab.h(keyList);
					int groupCount = nsoftware.Sys.Internal.Public.ibp41ab.g(keyList);
					for (int i = 0; i < groupCount; i++) {
						dh();
						nint item = nsoftware.Sys.Internal.Public.ibp41ab.e(group);
						int itemCount = nsoftware.Sys.Internal.Public.ibp41ab.d(group);
						// The inner loop also stops early at the first item without a certificate
						// context.
						for (int j = 0; j < itemCount && nsoftware.Sys.Internal.Public.ibp41ab.c(item) != System.IntPtr.Zero; j++) {
							string certSubject = "";
							string certIssuer = "";
							dh();
							nint certContext = nsoftware.Sys.Internal.Public.ibp41ab.c(item);
							certSubject = nsoftware.Sys.Internal.Public.ibp41l.c(certContext);
							certIssuer = nsoftware.Sys.Internal.Public.ibp41l.i(certContext);
							string certSerial = nsoftware.Sys.Internal.Public.ibp41l.d(certContext);
							byte[] encoded = nsoftware.Sys.Internal.Public.ibp41l.o(certContext);
							encoded = TextUtil.c(encoded, "CERTIFICATE");
							nsoftware.Sys.Internal.Public.ibp41y keyInfo = nsoftware.Sys.Internal.Public.ibp41ab.a(keyList);
							a(encoded, certSubject, certIssuer, certSerial, keyInfo.a, keyInfo.b);
							item = nsoftware.Sys.Internal.Public.ibp41ab.b(item);
						}
						group = nsoftware.Sys.Internal.Public.ibp41ab.f(group);
					}
				} finally {
					// keyList is released only when it was obtained, so an early failure does not
					// release a zero handle.
					if (keyList != System.IntPtr.Zero) {
						nsoftware.Sys.Internal.Public.ibp41i.b(keyList);
					}
				}
			} else {
				// The managed path has no key details, so it reports 0 for key type and key
				// length.
				ibp41km[] certificates = certificate.v();
				foreach (ibp41km cert in certificates) {
					a(cert.r(), cert.w(), cert.i(), cert.o(), 0, 0);
				}
			}
			return output.ToString();
		}

		/// <summary>
		/// Returning false stops the native enumeration, which happens as soon as base.u is
		/// non-null.
		/// </summary>
		private bool OnStoreFound(nint storeNamePointer, uint flags, nint storeInfo, nint reserved, nint argument) {
			d(Marshal.PtrToStringUni(storeNamePointer));
			return base.u == null;
		}

		internal virtual void a(byte[] encoded, String certSubject, String certIssuer, String certSerial, int keyType, int keyLength) {
			if (listener != null) {
				listener.b0(encoded, certSubject, certIssuer, certSerial, keyType, keyLength);
			}
			// Key type and length are written in hexadecimal, so a 1024-bit key appears as "400".
			output.WriteLine("{0}\t{1}\t{2}\t{3:x}\t{4:x}", certSubject, certIssuer, certSerial, keyType, keyLength);
		}

		internal virtual void a(byte[] encoded, String certSubject, String certIssuer, String certSerial, bool hasPrivateKey) {
			if (listener != null) {
				listener.b1(encoded, certSubject, certIssuer, certSerial, hasPrivateKey);
			}
			// The boolean is written with its default text, True or False.
			output.WriteLine("{0}\t{1}\t{2}\t{3}", certSubject, certIssuer, certSerial, hasPrivateKey);
		}

		public override void bz(int code, String message) {
			if (listener != null) {
				listener.b2(code, message);
			}
		}

		/// <summary>
		/// The listener is notified before the line reaches output, the same order the certificate
		/// report methods use.
		/// </summary>
		internal virtual void d(string line) {
			if (listener != null) {
				listener.b3(line);
			}
			output.WriteLine(line);
		}
	}
}
