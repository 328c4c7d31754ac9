/*
 * Holds proxy connection settings whose setters refuse changes while a connection is flagged
 * through a(bool). Setting the user or the password rebuilds the authorization value from both.
 */
namespace nsoftware.core {
	using System;
	using System.Net;
	using IBizPay;
	
	internal class FirewallSettings : ibp41j0 {
		private bool connected = false;
		private String authorization = "";
		private String host = "";
		private String password = "";
		private int port = 0;
		private int firewallType = 0;
		private String user = "";
		private bool autoDetect = false;

		public FirewallSettings() {		
		}
		public String f() {
			return authorization;
		}
		public String b() {
			return host;
		}
		public String g() {
			return password;
		}
		public int c() {
			return port;
		}
		public int e() {
			return firewallType;
		}
		public String d() {
			return user;
		}
		public bool h() {
			return autoDetect;
		}
		public void c(String value) {
			if (connected)
				throw new LibraryException(211, "Cannot change Firewall Authorization while connected.");
			// Null becomes ibp41x.c; the next call to d(String) or b(String) replaces this value.
			authorization = (value != null ? value : ibp41x.c);
		}
		public void a(String value) {
			if (connected)
				throw new LibraryException(211, "Cannot change Firewall Host while connected.");
			host = (value != null ? value : ibp41x.c);
		}
		public void b(String value) {
			if (connected)
				throw new LibraryException(211, "Cannot change Firewall Password while connected.");
			password = (value != null ? value : ibp41x.c);
			this.UpdateAuthorization();
		}
		public void a(int value) {
			if (connected)
				throw new LibraryException(211, "Cannot change Firewall Port while connected.");
			port = value;
		}
		public void b(int value) {
			if (connected)
				throw new LibraryException(211, "Cannot change Firewall Type while connected.");
			firewallType = value;
			// Fills in a port only if none is set: type 1 gets 80 and any other type gets 1080. A
			// port set earlier is kept.
			if (port == 0) {
				port = (value == 1 ? 80 : 1080);
			}
		}
		public void d(String value) {
			if (connected)
				throw new LibraryException(211, "Cannot change Firewall User while connected.");
			user = (value != null ? value : ibp41x.c);
			this.UpdateAuthorization();
		}
		public void b(bool value) {
			if (connected)
				throw new LibraryException(211, "Cannot change Firewall AutoDetect while connected.");
			autoDetect = value;
		}
		private void UpdateAuthorization() {
			// With neither a user nor a password, the authorization is cleared to ibp41x.c.
			if (user.Length == 0 && password.Length == 0) {
				authorization = ibp41x.c;
			} else {
				ibp41i6 t = new ibp41i6(null, new Object());
				t.mi = 1;
				// Passes the "user:password" text through ibp41i6. An exception from e(2) is
				// ignored, and m() is still read.
				t.a(TextUtil.f(user + ":" + password));
				try {
					t.e(2);
				} catch (LibraryException) {
				}
				authorization = TextUtil.a(t.m());
			}
		}
		public void a(bool value) {
			// While this is true, every public setter above throws error 211.
			connected = value;
		}
	}
}
