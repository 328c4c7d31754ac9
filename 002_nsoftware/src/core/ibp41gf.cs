/*
 * Drives one TCP connection for an owner object. It keeps remote, local, proxy and SSL settings,
 * opens the connection through kb, can run an HTTP CONNECT, SOCKS4, SOCKS4a or SOCKS5 handshake
 * and then SSL, and passes received data and status to the owner's IDataEvents and ISecureEvents
 * callbacks. The field state goes from 0 (idle) to 1 (connecting) to 2 (connected), and through 3
 * (disconnecting) back to 0; most setters refuse changes outside states 0 and 3. A connect runs j,
 * a(bool, bool), f(LibraryException), the proxy reply parsers fed by d(byte[], bool),
 * onRemoteConnected and completeConnection, which sets state 2 through e(null). Connection-result,
 * SSL and certificate callbacks that arrive on a thread other than base.h are queued on
 * eventRelay, and the caller waits in ce() until the relay reports completion.
 */
using ibp41a = nsoftware.Sys.Internal.Public.ibp41a;
using ibp41r = nsoftware.core.j2cs.ibp41r;
using System;
using System.Net.Sockets;
using System.Net;
using nsoftware.core.j2cs;
using nsoftware.Sys.Internal.Public;

namespace nsoftware.core
{
	internal class ibp41gf : TimedComponent, IConnectionSettings, ISecureEvents, ibp41ls, IStatusSink
	{
		/// <summary>
		/// Tracks SSL progress for the current connection. It is reset to 0 on connect and
		/// disconnect, read as 1 and 2 by completeConnection under start mode 2, and set to 3 by
		/// the handshake callbacks, which ends the wait loop in startSsl.
		/// </summary>
		protected internal int ar = 0;
		/// <summary>
		/// 0 idle, 1 connecting, 2 connected, 3 disconnecting. j() refuses a new connect in states
		/// 1 and 2, and e() and c() are the usual places that set 2 or 0.
		/// </summary>
		private int state = 0;
		/// <summary>
		/// SOCKS5 progress: 1 waits for the method reply, 2 for the authentication reply, 3 for the
		/// command reply and 4 for the rest of the address; 0 when no SOCKS5 exchange is running.
		/// </summary>
		private int socksStep = 0;
		/// <summary>
		/// 1 when the last connect or disconnect was requested as blocking, 2 otherwise. Only in
		/// blocking mode do the error paths reset state to 0 themselves, which ends the loop in
		/// a(bool, bool).
		/// </summary>
		private int connectMode = 0;
		/// <summary>
		/// The line and receive settings are stored here and pushed to kb only while connected. The
		/// proxy handshake overrides them on kb, so completeConnection and applyLineSettings apply
		/// them again once the connection completes.
		/// </summary>
		private bool acceptData = true;
		private byte[] eol = ibp41d4.b;
		private int maxLineLength = 2048;
		private bool modeFlag;
		private int remotePort = 0;
		private string remoteHost = ibp41d4.hx;
		protected internal int jy = 0;
		protected internal string jz = "";
		private string boundHost = "";
		protected internal ibp41kh kb = null;
		protected internal FirewallSettings kc = new FirewallSettings();
		/// <summary>
		/// Raw bytes appended after the CONNECT request headers. They are copied on set, so later
		/// changes to the caller's array do not affect them.
		/// </summary>
		private byte[] firewallData = ibp41d4.b;
		/// <summary>
		/// Collects fragments of the proxy status line. proxyStatusLine stays null until that line
		/// is complete; later lines are only checked for the blank line that ends the headers.
		/// </summary>
		private ByteBuffer proxyResponse = new ByteBuffer();
		private byte[] proxyStatusLine = ibp41d4.b;
		/// <summary>
		/// When true, the SOCKS5 step sends BIND instead of CONNECT and waits for an inbound peer.
		/// </summary>
		private bool firewallListener = false;
		private static string httpVersion;
		private static string[] socks5Errors;
		private static string[] socks4Errors;
		private static byte[] wildcardHash;
		private ibp41i1 eventRelay = null;
		/// <summary>
		/// When set, status messages from a(string, LibraryException) are also sent through
		/// eventRelay to the base.h thread; otherwise they fire on the calling thread.
		/// </summary>
		private bool fireStatusFromMainThread = false;
		private j2cs.StreamConnection dataSink = null;
		protected internal bool z = true;
		private bool pauseOnModeFlag = true;
		protected ibp41km kh = null;
		private ibp41df helper = new ibp41df();
		internal ibp41km af = null;
		internal ibp41km ag = null;
		/// <summary>
		/// SSL options passed to the negotiator in startSsl and mapped to settings in cw: ah holds
		/// the enabled cipher suites, ki the enabled protocols, aj the cipher strength, ak the
		/// security flags and al the chain flags.
		/// </summary>
		internal string ah = "*";
		internal int ki = 255;
		internal int aj = 40;
		internal int ak = 0;
		internal int al = 0;
		internal string am = ibp41d4.hx;
		/// <summary>
		/// Released and cleared by cm(). That happens on c7(true) and after every disconnect unless
		/// ReuseSSLSession is set.
		/// </summary>
		private Sys.Internal.Public.ibp41a sessionHandle = null;
		private bool useManagedSsl = false;
		/// <summary>
		/// Taken from kb after a successful handshake and handed to the next negotiator through
		/// k().
		/// </summary>
		private object sslSessionData = null;
		private SessionCache sslOptions = null;
		/// <summary>
		/// In completeConnection, 3 means no SSL, 1 means SSL right after any proxy setup, and 2
		/// defers SSL until ar has been advanced. aq() treats 0 as 1.
		/// </summary>
		private int sslStartMode = 3;
		/// <summary>
		/// The start mode in effect for the current connection, copied from sslStartMode by aq() at
		/// each connect.
		/// </summary>
		protected internal int kl = 3;
		private bool sslClientMode = true;
		private bool useDefaultCredentials = false;
		private bool reuseSslSession = false;
		private bool acceptAnyServerCert = false;
		private ISecureEvents certificateHandler = null;
		protected internal string kr = ibp41d4.hx;
		private IDataEvents eventSink = null;
		protected internal bool kt = false;

		public ibp41gf(object owner, Socket socket, object context)
			: base(context)
		{
			// Callbacks are bound before anything else, so kt is known when the SSL start mode is
			// chosen.
			a(owner);
			if (!kt)
			{
				sslStartMode = 3;
			}
			eventRelay = new ibp41i1(this);
			kb = new ibp41ez(this, socket, context);
			if (socket != null)
			{
				// For an already accepted socket, the peer endpoint is read at once, so a6() and
				// cv() report it without a connect.
				remoteHost = SystemHelper.b(socket);
				remotePort = SystemHelper.a(socket);
			}
		}
		public virtual void a(object owner)
		{
			// An owner is bound by the interfaces it implements. An owner that implements neither
			// gets no events, and kt records whether certificate callbacks exist.
			if (owner is IDataEvents)
			{
				eventSink = (IDataEvents)owner;
			}
			if (owner is ISecureEvents)
			{
				certificateHandler = (ISecureEvents)owner;
			}
			kt = owner is ISecureEvents;
		}

		public override void c7(bool value)
		{
			// Turning the flag on while ib is false first releases the SSL session handle and
			// forces a disconnect, ignoring any error, before the base class stores the value.
			if (value && !ib)
			{
				cm();
				try
				{
					a(false, false);
				}
				catch (System.Exception E)
				{
				}
			}
			base.c7(value);
		}
		/// <summary>
		/// Gets or sets a configuration setting.
		/// </summary>
		/// <param name="setting">Configuration parameters.</param>
		/// <returns>The current value when reading a setting, otherwise an empty string.</returns>
		protected internal override string cw(ConfigSetting setting)
		{
			// Each branch serves both directions. When setting.a() is false the call is a read and
			// returns the current value as text; when it is true the value is written and an empty
			// string is returned. Names not matched here go to the base class.
			if (setting.a("LocalHost"))
			{
				if (!setting.a())
				{
					return cf();
				}
				else
				{
					bc((string)setting.c());
				}
			}
			else if (setting.a("LocalPort"))
			{
				if (!setting.a())
				{
					return ("" + cw());
				}
				else
				{
					t((int)setting.b());
				}
			}
			else if (setting.a("FirewallData"))
			{
				if (!setting.a())
				{
					// FirewallData is exchanged as text and converted by ibp41i in both
					// directions.
					return nsoftware.core.j2cs.ibp41i.b((byte[])cx());
				}
				else
				{
					f(nsoftware.core.j2cs.ibp41i.f((string)setting.f()));
				}
			}
			else if (setting.a("FirewallListener"))
			{
				if (!setting.a())
				{
					return ("" + ci());
				}
				else
				{
					l((bool)setting.d());
				}
			}
			else if (setting.a("TcpNoDelay"))
			{
				if (!setting.a())
				{
					return ("" + ct());
				}
				else
				{
					n((bool)setting.d());
				}
			}
			else if (setting.a("InBufferSize"))
			{
				if (!setting.a())
				{
					return ("" + cg());
				}
				else
				{
					p((int)setting.b());
				}
			}
			else if (setting.a("OutBufferSize"))
			{
				if (!setting.a())
				{
					return ("" + cu());
				}
				else
				{
					r((int)setting.b());
				}
			}
			else if (setting.a("MaxLineLength"))
			{
				if (!setting.a())
				{
					return ("" + cb());
				}
				else
				{
					q((int)setting.b());
				}
			}
			else if (setting.a("hf13FireConnectionStatusFromMainThread"))
			{
				if (!setting.a())
				{
					return ("" + fireStatusFromMainThread);
				}
				else
				{
					fireStatusFromMainThread = (bool)setting.d();
				}
			}
			else if (setting.a("HF12FireFromMasterThread"))
			{
				if (!setting.a())
				{
					return ("" + da());
				}
				else
				{
					base.SetUseMasterThread((bool)setting.d());
				}
			}
			else if (setting.a("UseIPv6"))
			{
				if (!setting.a())
				{
					return ("" + ch());
				}
				else
				{
					p((bool)setting.d());
				}
			}
			else if (setting.a("MustUseThreadPool"))
			{
				if (!setting.a())
				{
					return ("" + kb.av);
				}
				else
				{
					kb.av = (bool)setting.d();
				}
			}
			else if (setting.a("Blocking"))
			{
				if (!setting.a())
				{
					return ("" + kb.p());
				}
				else
				{
					kb.e((bool)setting.d());
				}
			}
			else if (setting.a("CertChainFlags"))
			{
				if (!setting.a())
				{
					return ("" + al);
				}
				else
				{
					al = (int)setting.b();
				}
			}
			else if (setting.a("SSLEnabledCipherSuites"))
			{
				if (!setting.a())
				{
					return ("" + cr());
				}
				else
				{
					bd((string)setting.f());
				}
			}
			else if (setting.a("ReuseSSLSession"))
			{
				if (!setting.a())
				{
					return ("" + ck());
				}
				else
				{
					g((bool)setting.d());
				}
			}
			else if (setting.a("SSLProvider"))
			{
				if (!setting.a())
				{
					return ("" + az());
				}
				else
				{
					ax((string)setting.c());
				}
			}
			else if (setting.a("SSLCipherStrength"))
			{
				if (!setting.a())
				{
					return ("" + a1());
				}
				else
				{
					a0((int)setting.b());
				}
			}
			else if (setting.a("SSLEnabledProtocols"))
			{
				if (!setting.a())
				{
					return ("" + a3());
				}
				else
				{
					a2((int)setting.b());
				}
			}
			else if (setting.a("SSLSecurityFlags"))
			{
				if (!setting.a())
				{
					return ("" + a5());
				}
				else
				{
					a4((int)setting.b());
				}
			}
			else if (setting.a("SSLClientMode"))
			{
				if (!setting.a())
				{
					return ("" + at());
				}
				else
				{
					h((bool)setting.d());
				}
			}
			else if (setting.a("UseDefaultCredentials"))
			{
				if (!setting.a())
				{
					return ("" + au());
				}
				else
				{
					k((bool)setting.d());
				}
			}
			else if (setting.a("AcceptAnyServerCert"))
			{
				if (!setting.a())
				{
					return ("" + cc());
				}
				else
				{
					i((bool)setting.d());
				}
			}
			else if (setting.a("UseManagedSSL"))
			{
				if (!setting.a())
				{
					return ("" + cj());
				}
				else
				{
					o((bool)setting.d());
				}
			}
			else if (setting.a("FirewallAutoDetect"))
			{
				// Each Firewall* branch creates kc first if it is null, so both reads and writes
				// have an object to work on.
				if (kc == null)
				{
					kc = new FirewallSettings();
				}
				if (!setting.a())
				{
					return ("" + kc.h());
				}
				else
				{
					kc.b((bool)setting.d());
				}
			}
			else if (setting.a("FirewallType"))
			{
				if (kc == null)
				{
					kc = new FirewallSettings();
				}
				if (!setting.a())
				{
					return ("" + kc.e());
				}
				else
				{
					kc.b((int)setting.b());
				}
			}
			else if (setting.a("FirewallHost"))
			{
				if (kc == null)
				{
					kc = new FirewallSettings();
				}
				if (!setting.a())
				{
					return kc.b();
				}
				else
				{
					kc.a((string)setting.c());
				}
			}
			else if (setting.a("FirewallPort"))
			{
				if (kc == null)
				{
					kc = new FirewallSettings();
				}
				if (!setting.a())
				{
					return ("" + kc.c());
				}
				else
				{
					kc.a((int)setting.b());
				}
			}
			else if (setting.a("FirewallUser"))
			{
				if (kc == null)
				{
					kc = new FirewallSettings();
				}
				if (!setting.a())
				{
					return kc.d();
				}
				else
				{
					kc.d((string)setting.c());
				}
			}
			else if (setting.a("FirewallPassword"))
			{
				if (kc == null)
				{
					kc = new FirewallSettings();
				}
				if (!setting.a())
				{
					return kc.g();
				}
				else
				{
					kc.b((string)setting.c());
				}
			}
			else if (setting.a("FirewallAuthorization"))
			{
				if (kc == null)
				{
					kc = new FirewallSettings();
				}
				if (!setting.a())
				{
					return kc.f();
				}
				else
				{
					kc.c((string)setting.c());
				}
			}
			else if (setting.a("CloseStreamAfterTransfer"))
			{
				if (!setting.a())
				{
					return ("" + z);
				}
				else
				{
					z = (bool)setting.d();
				}
			}
			else
			{
				return base.cw(setting);
			}
			return "";
		}

		public void p(bool value)
		{
			kb.c(value);
		}
		
		public bool ch()
		{
			return kb.r();
		}
		
		internal void b5()
		{
			base.b5();
			// eventRelay.b() runs after the base step only when no thread is recorded in base.h.
			if (base.h == null)
			{
				eventRelay.b();
			}
		}
		
		internal override void @as(int timeout)
		{
			try
			{
				base.@as(timeout);
			}
			finally
			{
				// This runs in finally, so even a wait that threw still leads to kb.j(),
				// eventRelay.b() and dh() when the caller is the base.h thread.
				if (SystemHelper.a() == base.h)
				{
					kb.j();
					eventRelay.b();
					dh();
				}
			}
		}

		public bool cl()
		{
			return z;
		}

		public void m(bool value)
		{
			lock (x)
			{
				modeFlag = value;
				// Turning the mode on also stops data acceptance through q(false) when
				// pauseOnModeFlag is set. kb is told only while connected; otherwise
				// completeConnection applies the stored value.
				if (value && pauseOnModeFlag)
				{
					q(false);
				}
				if (state == 2)
				{
					kb.b(value);
				}
			}
		}
		
		public void l(bool value)
		{
			lock (x)
			{
				// Allowed only while idle or disconnecting, because sendSocks5Command reads this
				// flag during the handshake.
				if ((state == 0) || (state == 3))
				{
					firewallListener = value;
				}
				else
				{
					throw new LibraryException(211, "Action impossible in control's present state.");
				}
			}
		}
		
		public bool ci()
		{
			return firewallListener;
		}
		
		public bool ck()
		{
			return reuseSslSession;
		}
		
		public void g(bool value)
		{
			reuseSslSession = value;
		}

		public void u(int value)
		{
			lock (x)
			{
				// Refused with 212 while connecting or connected. A new value takes effect when
				// aq() copies it into kl at the next connect.
				if ((state == 1) || (state == 2))
				{
					throw new LibraryException(212, "Action impossible while connected.");
				}
				sslStartMode = value;
			}
		}
		
		public int cs()
		{
			return sslStartMode;
		}
		
		internal virtual void aq()
		{
			// Example: sslStartMode 0 and 1 both give kl = 1, while 2 and 3 are copied unchanged.
			kl = sslStartMode == 0 ? 1 : sslStartMode;
		}
		
		public bool at()
		{
			return sslClientMode;
		}
		
		public void h(bool value)
		{
			sslClientMode = value;
		}
		
		public bool au()
		{
			return useDefaultCredentials;
		}
		
		public void k(bool value)
		{
			useDefaultCredentials = value;
		}
		
		public bool cj()
		{
			return useManagedSsl;
		}
		
		public void o(bool value)
		{
			useManagedSsl = value;
		}
		
		public ibp41km av()
		{
			return kh;
		}
		
		public void aw(ibp41km certificate)
		{
			// A certificate whose u() is false is rejected with error 223. Null is accepted and
			// clears the client certificate.
			if ((certificate != null) && !certificate.u())
			{
				throw new LibraryException(223, "SSLCert must have a private key.");
			}
			kh = certificate;
		}
		
		public void ax(string provider)
		{
			lock (x)
			{
				// The name is normalized by ibp41i.h, and "*" is then replaced by a fixed provider
				// name.
				am = nsoftware.core.j2cs.ibp41i.h(provider);
				if (am.Equals("*"))
				{
					am = "Microsoft Unified Security Protocol Provider";
				}
			}
		}
		
		public void i(bool value)
		{
			acceptAnyServerCert = value;
		}
		
		public bool cc()
		{
			return acceptAnyServerCert;
		}
		
		public virtual bool ay()
		{
			// The result is passed to the negotiator's h() in startSsl. This class returns false,
			// and the method is virtual so a subclass can change it.
			return false;
		}
		
		public string az()
		{
			return am;
		}
		
		public void a(ibp41km certificate)
		{
			// ba() compares this certificate with the server certificate when deciding whether to
			// accept it.
			af = certificate;
		}
		
		public ibp41km cz()
		{
			return af;
		}
		
		public ibp41km cp()
		{
			return ag;
		}
		
		public void a0(int value)
		{
			aj = value;
		}
		
		public int a1()
		{
			return aj;
		}
		
		public string cr()
		{
			return ah;
		}
		
		public void bd(string value)
		{
			ah = value;
		}
		
		public void a2(int value)
		{
			ki = value;
		}
		
		public int a3()
		{
			return ki;
		}
		
		public void a4(int value)
		{
			ak = value;
		}
		
		public int a5()
		{
			return ak;
		}
		
		internal void cm()
		{
			// Frees the handle and nulls it, so a second call does nothing.
			if (sessionHandle != null)
			{
				nsoftware.Sys.Internal.Public.ibp41q.h(sessionHandle);
				sessionHandle = null;
			}
		}
		/// <summary>
		/// Connects to the given remote host.
		/// </summary>
		/// <param name="host">The remote host.</param>
		/// <param name="port">The remote port.</param>
		public void f(string host, int port)
		{
			// be and s refuse changes while a connection is in progress, so this throws 101 or 100
			// before j is reached.
			be(host);
			s(port);
			j(true);
		}
		/// <summary>
		/// Disconnects from the remote host.
		/// </summary>
		public void cd()
		{
			j(false);
		}
		
		public byte[] cx()
		{
			return firewallData;
		}
		/// <summary>
		/// Sets the firewall data for the connection.
		/// </summary>
		public void f(byte[] data)
		{
			// Null becomes length 0; b() then resets firewallData instead of copying.
			b(data, 0, (data == null) ? 0 : data.Length);
		}
		
		public void b(byte[] data, int offset, int length)
		{
			lock (x)
			{
				if ((state == 0) || (state == 3))
				{
					// Null resets the data and ignores offset and length. Otherwise exactly length
					// bytes from offset are copied into a new array. Refused with 211 while
					// connecting or connected.
					if (data == null)
					{
						firewallData = ibp41d4.b;
					}
					else
					{
						firewallData = new byte[length];
						nsoftware.core.j2cs.ibp41o.a(data, offset, firewallData, 0, length);
					}
				}
				else
				{
					throw new LibraryException(211, "Action impossible in control's present state.");
				}
			}
		}
		
		public virtual void bc(string host)
		{
			lock (x)
			{
				if ((state == 0) || (state == 3))
				{
					// jz keeps the text as given, while kb receives the value normalized by
					// ibp41i.h.
					jz = host;
					kb.a(nsoftware.core.j2cs.ibp41i.h(host));
				}
				else
				{
					string msg = "Cannot change the LocalHost at this time. A connection is in progress.";
					throw new LibraryException(107, msg);
				}
			}
		}
		
		public virtual string cf()
		{
			lock (x)
			{
				// While connected, a non-empty jz wins over kb's value. jz is set by bc and by the
				// SOCKS5 BIND reply, so a listener reports the proxy's bound address.
				return ((state == 2) && (jz.Length > 0)) ? jz : kb.d();
			}
		}
		
		public virtual void t(int port)
		{
			lock (x)
			{
				if ((state == 0) || (state == 3))
				{
					kb.f(port);
				}
				else
				{
					string msg = "Cannot change the LocalPort at this time. A connection is in progress.";
					throw new LibraryException(106, msg);
				}
			}
		}
		
		public virtual int cw()
		{
			lock (x)
			{
				// Same rule as cf(): while connected, a non-zero jy, which is set from a SOCKS5
				// BIND reply, is reported instead of kb's port.
				return ((state == 2) && (jy != 0)) ? jy : kb.o();
			}
		}
		
		public void be(string host)
		{
			lock (x)
			{
				if ((state == 0) || (state == 3))
				{
					remoteHost = nsoftware.core.j2cs.ibp41i.h(host);
				}
				else
				{
					string msg = "Cannot change the RemoteHost at this time. A connection is in progress.";
					throw new LibraryException(101, msg);
				}
			}
		}
		
		public string a6()
		{
			return remoteHost;
		}
		
		public void s(int port)
		{
			lock (x)
			{
				if ((state == 0) || (state == 3))
				{
					remotePort = port;
				}
				else
				{
					string msg = "Cannot change the RemotePort at this time. A connection is in progress.";
					throw new LibraryException(100, msg);
				}
			}
		}
		
		public int cv()
		{
			return remotePort;
		}
		
		internal void ai()
		{
			base.ai();
			// ar is reset as well as the base state, so SSL progress always starts again from 0.
			ar = 0;
		}
		/// <summary>
		/// Connects to or disconnects from the remote host.
		/// </summary>
		/// <param name="connect">Whether to connect or to disconnect.</param>
		public void j(bool connect)
		{
			lock (x)
			{
				// Computed once before the attempt. When true, ai() resets before connecting;
				// afterwards, even on failure, base.e is cleared and b5() runs if base.j is set.
				bool flushOnClose = base.d > 0 && base.e == 0;
				
				if (connect)
				{
					if (state == 1)
					{
						throw new LibraryException(1105, "Already connecting. If you want to reconnect, close the current connection first.");
					}
					if (state == 2)
					{
						throw new LibraryException(104, "Already connected. If you want to reconnect, close the current connection first.");
					}
					if (flushOnClose)
					{
						ai();
					}
					else
					{
						ar = 0;
					}
				}

				try
				{
					// A non-zero base.d makes the call blocking, so a(bool, bool) pumps c5() until
					// the state changes.
					a(connect, base.d != 0);
				}
				finally
				{
					if (flushOnClose)
					{
						base.e = 0;
						if (base.j)
						{
							b5();
						}
					}
				}
			}
		}
		
		internal void a(bool connect, bool blocking)
		{
			if (connect)
			{
				aq();
				// System proxy detection runs only for a new connection with FirewallAutoDetect
				// on.
				if (!co() && ((kc != null) && kc.h()))
				{
					detectSystemProxy();
				}
				// With a proxy type set, kb connects to the proxy host and port. remoteHost and
				// remotePort are then sent inside the proxy request.
				if ((kc != null) && (kc.e() != 0))
				{
					kb.b(kc.b());
					kb.d(kc.c());
				}
				else
				{
					kb.b(remoteHost);
					kb.d(remotePort);
				}
				state = 1;
				socksStep = 0;
				((ibp41d4)this).d(null);
				kb.f(true);
			}
			else
			{
				// Disconnecting while already idle only asks kb to close and returns, with no
				// state change or events.
				if (state == 0)
				{
					kb.a(false, false);
					return;
				}
				else
				{
					state = 3;
				}
			}
			connectMode = blocking ? 1 : 2;

			// st remembers the state this call set (1 or 3). In blocking mode c5() is pumped until
			// a callback moves state away from it, for example e(null) setting 2 or c() setting 0.
			int st = state;
			
			try
			{
				kb.a(connect, blocking);
			}
			catch (LibraryException E)
			{
				// A failure from kb resets state to 0, so the next connect is not refused as
				// already connecting.
				state = 0;
				throw E;
			}
			if (connectMode == 1)
			{
				while (st == state)
				{
					try
					{
						c5();
					}
					catch (LibraryException E)
					{
						state = 0;
						kb.a(false, false);
						// A failure while pumping also closes kb before the error is rethrown.
						throw E;
					}
				}
			}
		}
		
		private void detectSystemProxy()
		{
			// Reads a ";"-separated list of entries and keeps the last one that starts with
			// "socks=" and has a colon. Example: "socks=proxyhost:1080" gives host "proxyhost",
			// port 1080 and type 3, which f(LibraryException) handles as SOCKS5. A port that is
			// not a number lets the FormatException from Int32.Parse escape.
			if (!ibp41h1.c())
			{
				return;
			}
			j2cs.ibp41r entries = new j2cs.ibp41r(ibp41h1.b(), ";");
			string host = ibp41d4.hx;
			int port = -1;

			while (entries.c())
			{
				string entry = entries.b();
				int equalsIndex = entry.IndexOf("=");
				int colonIndex = entry.IndexOf(":");
				if (equalsIndex > -1 && colonIndex > -1 && entry.StartsWith("socks="))
				{
					host = nsoftware.core.j2cs.ibp41i.a(entry, equalsIndex + 1, colonIndex);
					port = Int32.Parse(nsoftware.core.j2cs.ibp41i.a(entry, colonIndex + 1));
				}
			}
			if (host.Length > 0 && port > -1)
			{
				kc.a(host);
				kc.a(port);
				kc.b(3);
			}
		}
		
		public bool co()
		{
			return state == 2;
		}

		public void q(bool value)
		{
			lock (x)
			{
				// The value is stored in any state but reaches kb only while connected;
				// completeConnection passes the stored value on later.
				acceptData = value;
				if (state == 2)
				{
					kb.f(value);
				}
			}
		}
		/// <summary>
		/// Controls the separator used to separate lines received in LineReceived events or ReadLine.
		/// </summary>
		public void g(byte[] value)
		{
			lock (x)
			{
				// The separator is normalized by ibp41i.h before it is stored and, while
				// connected, passed to kb.
				eol = nsoftware.core.j2cs.ibp41i.h(value);
				if (state == 2)
				{
					kb.b(eol);
				}
			}
		}
		public byte[] cn()
		{
			return eol;
		}
		
		internal void a(byte[] data, int offset, int length, int flags, int chunkSize)
		{
			lock (x)
			{
				// Sends in pieces of at most chunkSize bytes and checks state before each one.
				// Example: 150000 bytes with 65536 go out as 65536, 65536 and 18928. A length of 0
				// sends nothing and skips the state check.
				while (length > 0)
				{
					if (state != 2)
					{
						throw new LibraryException(1117, "Action impossible while not connected.");
					}
					int count = length > chunkSize ? chunkSize : length;
					kb.b(data, offset, count, flags);
					offset += count;
					length -= count;
				}
			}
		}
		
		internal void b(byte[] data, int flags)
		{
			a(data, 0, data.Length, flags, 65536);
		}
		
		internal void a(byte[] data, int offset, int length, int flags)
		{
			a(data, offset, length, flags, 65536);
		}
		/// <summary>
		/// The maximum number of bytes to accumulate before firing a LineReceived event.
		/// </summary>
		/// <param name="value">The maximum number of bytes to accumulate before firing a LineReceived event.</param>
		public void q(int value)
		{
			lock (x)
			{
				// Unlike the other line settings, the length reaches kb immediately in any state.
				// applyLineSettings passes it again when the connection completes.
				maxLineLength = value;
				kb.b(value);
			}
		}
		
		public int cb()
		{
			return maxLineLength;
		}

		public void n(bool value)
		{
			lock (x)
			{
				kb.d(value);
			}
		}
		
		public bool ct()
		{
			return kb.k();
		}
		
		public virtual void p(int value)
		{
			lock (x)
			{
				kb.a(value);
			}
		}
		
		public int cg()
		{
			return kb.e();
		}
		
		public virtual void r(int value)
		{
			lock (x)
			{
				kb.c(value);
			}
		}
		
		public int cu()
		{
			return kb.l();
		}
		
		public override void a7(int value)
		{
			base.a7(value);
			// A positive value also turns on the kb option that the Blocking setting controls;
			// zero or less turns it off.
			kb.e((value > 0));
		}
		
		private void sendHttpConnect() 
		{
			//send initial CONNECT command
			string request = "CONNECT " + remoteHost + ":" + remotePort + " " + httpVersion + ibp41d4.hz;
			// The authorization text is inserted as stored after "basic", with no encoding done
			// here.
			string authorization = kc.f();
			if (authorization.Length > 0) 
			{
				request = request + "Proxy-authorization: basic " + authorization + ibp41d4.hz;
			}
			kb.a(nsoftware.core.j2cs.ibp41i.f(request.ToString()));
			// Raw firewallData goes after the headers and before the final ibp41d4.l terminator.
			if (firewallData.Length > 0) 
			{
				kb.a((byte[])firewallData);
			}
			kb.a(ibp41d4.l);
		}
		
		private void readHttpProxyResponse(byte[] line, bool complete) 
		{
			// The status line can arrive in pieces. Incomplete fragments are buffered, and the
			// complete line has one trailing CR (13) removed before it is stored. Later lines are
			// ignored until a blank one, or one starting with CR, ends the headers.
			if (proxyStatusLine == null) 
			{
				if (complete) 
				{
					proxyResponse.c(line, 0, line.Length);
					int length = proxyResponse.b();
					if (proxyResponse.c(length - 1) == 13) 
					{
						length--;
					}
					proxyStatusLine = proxyResponse.b(0, length);
				}
				else 
				{
					proxyResponse.c(line);
				}
			}
			else 
			{
				//wait for the empty line that ends the response headers
				if (complete && (line.Length == 0 || line[0] == 13)) 
				{
					try 
					{
						// Index 9 is the first digit of the status code after the nine-character
						// "HTTP/1.x " prefix: 50 is '2' and 52 is '4'. A line too short to have
						// that index throws and ends in the same error 118.
						if (proxyStatusLine[9] == 50) //2 (success)
						{
							onRemoteConnected();
						}
						else if (proxyStatusLine[9] == 52) //4 (fail)
						{
							throw new LibraryException(118, "Firewall error. " + nsoftware.core.j2cs.ibp41i.b((byte[])proxyStatusLine) + ".");
						}
					}
					catch (System.Exception E) 
					{
						throw new LibraryException(118, "Firewall error. " + nsoftware.core.j2cs.ibp41i.b((byte[])proxyStatusLine) + ".");
					}
				}
			}
		}

		private void sendSocks4Request()
		{
			byte[] address = encodeSocksAddress(remoteHost);
			// SOCKS4 needs a numeric IPv4 address. A host name is resolved locally, and remoteHost
			// is overwritten with the first address found; if that fails, error 118 is raised,
			// which sendSocks4aRequest relies on.
			if (address[0] != 0x01)
			{
				try
				{
					remoteHost = Dns.GetHostByName(remoteHost).AddressList[0].ToString();
					address = encodeSocksAddress(remoteHost);
				}
				catch (System.Exception e)
				{
					throw new LibraryException(118, "Firewall error. Only resolved ip addresses are accepted.");
				}
			}
			byte[] user = nsoftware.core.j2cs.ibp41i.f(kc.d());
			// Layout: version 4, command 1, port high and low byte, four address bytes, the user
			// id, and a terminating 0. Example: port 8080 gives bytes 0x1F, 0x90, and user "ab"
			// gives 11 bytes in total.
			byte[] data = new byte[user.Length + 2 + 2 + 4 + 1];
			data[0] = 4;
			data[1] = 1;
			data[2] = (byte)(remotePort >> 8);
			data[3] = (byte)(remotePort & 0xFF);
			nsoftware.core.j2cs.ibp41o.a(address, 1, data, 4, 4);
			nsoftware.core.j2cs.ibp41o.a(user, 0, data, 8, user.Length);
			data[data.Length - 1] = 0;
			kb.a(data);
		}

		private void readSocks4Response(byte[] reply, bool complete)
		{
			// Code 90 means granted. Codes 91 to 93 map to socks4Errors entries 1 to 3 through
			// reply[1] - 90. Any other code falls into the catch and is shown as "<not known>".
			if (reply[1] == 90)
			{
				//Granted
				onRemoteConnected();
			}
			else
			{
				string msg;
				try
				{
					msg = reply[1] + ": " + socks4Errors[reply[1] - 90];
				}
				catch (System.Exception e)
				{
					msg = reply[1] + ": <not known>";
				}
				throw new LibraryException(118, "Firewall error. " + msg + ".");
			}
		}

		private void sendSocks4aRequest()
		{
			try
			{
				sendSocks4Request();
			}
			catch (LibraryException E)
			{
				if (E.b() == 118)
				{
					byte[] user = nsoftware.core.j2cs.ibp41i.f(kc.d());
					byte[] dest = encodeSocksAddress(remoteHost);
					int destLength = dest.Length;
					// The size is 8 header bytes, the user id and its null, the name without the
					// two-byte type and length prefix from encodeSocksAddress, and the final null.
					byte[] data = new byte[8 + user.Length + 1 + (destLength - 2) + 1];
					data[0] = 0x04;
					data[1] = 0x01;
					data[2] = (byte)(remotePort >> 8);
					data[3] = (byte)(remotePort & 0xFF);
					data[4] = data[5] = data[6] = 0;
					data[7] = 0x01;
					nsoftware.core.j2cs.ibp41o.a(user, 0, data, 8, user.Length);
					data[8 + user.Length] = 0;
					nsoftware.core.j2cs.ibp41o.a(dest, 2, data, 9 + user.Length, destLength - 2);
					data[data.Length - 1] = 0;
					kb.a(data);
				}
				else
				{
					throw (E);
				}
			}
		}

		private void sendSocks5Greeting()
		{
			// Version 5 offering two methods: 0 (no authentication) and 2 (username and password).
			byte[] greeting = new byte[4];
			greeting[0] = 5;
			greeting[1] = 2;
			greeting[2] = 0;
			greeting[3] = 2;
			kb.a(greeting);
		}

		private void sendSocks5Credentials()
		{
			// The username/password subnegotiation: version 1, a length byte and the user bytes,
			// then a length byte and the password bytes. Each length is cast to a byte.
			byte[] user = nsoftware.core.j2cs.ibp41i.f(kc.d());
			byte[] password = nsoftware.core.j2cs.ibp41i.f(kc.g());
			byte[] data = new byte[3 + user.Length + password.Length];
			data[0] = 1;
			data[1] = (byte)user.Length;
			nsoftware.core.j2cs.ibp41o.a(user, 0, data, 2, user.Length);
			data[2 + user.Length] = (byte)password.Length;
			nsoftware.core.j2cs.ibp41o.a(password, 0, data, 3 + user.Length, password.Length);
			kb.a(data);
		}

		private byte[] encodeSocksAddress(string host)
		{
			j2cs.ibp41r parser = new j2cs.ibp41r(host, ".");
			//initial payload assumes an IPv4 address; it is replaced below if the host is not one
			byte[] address = new byte[5];
			address[0] = 0x01;
			int index = 1;
			while (parser.c())
			{
				try
				{
					//write into array but limit array index to max 4
					if (index > 4)
					{
						index = 6;//more than four parts, this is not v4
						break;
					}
					address[index++] = (byte)Int32.Parse(parser.b());	//a.b.c.d
				}
				catch (FormatException e)
				{
					index = 6;//supply an invalid number (this is not v4)
				}
			}
			// Index 1 means no parts were read. Index 6 means a part was not numeric or there was
			// a fifth part, as in "1.2.3.4.5".
			if (index == 1 || index == 6)
			{
				//DomainName
				byte len = (byte)host.Length;
				address = new byte[len + 2];
				address[0] = 0x03;
				address[1] = len;
				nsoftware.core.j2cs.ibp41o.a(nsoftware.core.j2cs.ibp41i.f(host), 0, address, 2, len);
			}
			return address;
		}

		private void sendSocks5Command()
		{
			boundHost = null;
			// Five bytes are requested because readSocks5Response at step 3 reads reply indices up
			// to 4: version, reply code, reserved byte, address type and the first address byte.
			kb.b(5);
			// A listener clears the local and remote endpoints, and the BIND replies fill them in
			// again. boundHost is nulled above so that a CONNECT reply goes straight to
			// onRemoteConnected.
			if (firewallListener)
			{
				jz = ibp41d4.hx;
				jy = 0;
				remoteHost = ibp41d4.hx;
				remotePort = 0;
				sendSocks5Bind();
			}
			else
			{
				sendSocks5Connect();
			}
		}

		private void sendSocks5Connect()
		{
			byte[] address = encodeSocksAddress(remoteHost);
			int length = address.Length;
			byte[] data = new byte[length + 5];
			data[0] = 0x05;
			data[1] = 1;
			data[2] = 0;
			nsoftware.core.j2cs.ibp41o.a(address, 0, data, 3, length);
			data[3 + length] = (byte)(remotePort >> 8);
			data[4 + length] = (byte)(remotePort & 0xFF);
			kb.a(data);
		}

		private void sendSocks5Bind()
		{
			// BIND carries the address encoded from ibp41d4.hx and port 0.
			byte[] address = encodeSocksAddress(ibp41d4.hx);
			int length = address.Length;
			byte[] data = new byte[length + 5];
			data[0] = 0x05;
			data[1] = 2; //Bind
			data[2] = 0;
			nsoftware.core.j2cs.ibp41o.a(address, 0, data, 3, length);
			data[3 + length] = 0;
			data[4 + length] = 0;
			kb.a(data);
		}

		private void readSocks5AddressType(byte addressType, byte firstByte)
		{
			string prefix;
			int remaining;
			// firstByte is the address byte already read. IPv4 needs its 3 remaining bytes plus a
			// 2-byte port, giving 5. A domain needs its length plus 2. IPv6 needs 15 bytes plus 2,
			// giving 17. Any other type is error 118.
			switch (addressType)
			{
				case 0x01:
					prefix = (firstByte & 0xFF) + ".";
					remaining = 5;
					break;
				case 0x03:
					prefix = ibp41d4.hx;
					remaining = (firstByte + 2) & 0xFF;
					break;
				case 0x04:
					prefix = nsoftware.core.j2cs.ibp41i.b((int)firstByte) + ":";
					remaining = 17;
					break;
				default:
					throw new LibraryException(118, "Firewall error. " + nsoftware.core.j2cs.ibp41i.e(proxyStatusLine) + ".");
			}
			// Only a BIND records the prefix. For CONNECT, boundHost stays null and
			// readSocks5Address ignores the tail except to complete the connection.
			if (firewallListener)
			{
				boundHost = prefix;
			}
			socksStep = 4;
			kb.b(remaining);
		}
		
		private void readSocks5Address(byte[] data)
		{
			// A BIND gets two replies. The first carries the address the proxy listens on and is
			// stored as jz and jy, with the step set back to 3. The second carries the connecting
			// peer, which becomes remoteHost and remotePort before the connection completes.
			if (boundHost == null)
			{
				onRemoteConnected();
			}
			else
			{
				int port, offset;
				try
				{
					if (boundHost.EndsWith("."))
					{
						boundHost = boundHost + (data[0] & 0xFF) + "." + (data[1] & 0xFF) + "." + (data[2] & 0xFF);
						offset = 3;
					}
					else if (boundHost.Length == 0)
					{
						offset = data.Length - 2;
						boundHost = nsoftware.core.j2cs.ibp41i.c((byte[])data, 0, offset);
					}
					else
					{
						offset = 0;
						while (offset < 15)
						{
							boundHost = boundHost + nsoftware.core.j2cs.ibp41i.b((int)data[offset]);
							if (offset < 14)
							{
								boundHost = boundHost + ":";
							}
							offset++;
						}
					}
					// The port is big-endian after the address. Example: bytes 0x1F, 0x90 give
					// 8080.
					port = ((data[offset] & 0xFF) << 8) | (data[offset + 1] & 0xFF);
				}
				catch (System.Exception E)
				{
					throw new LibraryException(118, "Firewall error. " + nsoftware.core.j2cs.ibp41i.e(proxyStatusLine) + ".");
				}
				if ((jz.Length == 0))
				{
					jz = boundHost;
					jy = port;
					socksStep = 3;
				}
				else
				{
					remoteHost = boundHost;
					remotePort = port;
					onRemoteConnected();
				}
				boundHost = null;
			}
		}
		
		private void readSocks5Response(byte[] reply, bool complete)
		{
			// Each reply is handled according to socksStep, which was set when the matching
			// request was sent.
			switch (socksStep)
			{
				case 1:
					if (reply[1] == 2)
					{
						socksStep = 2;
						sendSocks5Credentials();
					}
					else if (reply[1] == 0)
					{
						socksStep = 3;
						sendSocks5Command();
					}
					else if (reply[1] == 0xFF)
					{
						socksStep = 0;
						throw new LibraryException(118, "Firewall error. Authentication method not accepted by server.");
					}
					else
					{
						throw new LibraryException(118, "Firewall error. Authentication method not accepted by server.");
					}
					break;
				case 2:
					if (reply[1] == 0)
					{
						socksStep = 3;
						sendSocks5Command();
					}
					else
					{
						throw new LibraryException(118, "Firewall error. User " + kc.d() + " not accepted.");
					}
					break;
				case 3:
					if (reply[1] == 0)
					{
						//reply[2] is unused/reserved
						readSocks5AddressType(reply[3], reply[4]);
					}
					else
					{
						string msg;
						try
						{
							// Reply codes 1 to 8 index socks5Errors directly. A larger code throws
							// inside the try and is reported as "Unassigned".
							msg = reply[1] + ": " + socks5Errors[reply[1]];
						}
						catch (System.Exception e)
						{
							msg = reply[1] + ": Unassigned";
						}
						throw new LibraryException(118, "Firewall error." + msg + ".");
					}
					break;
				case 4:
					readSocks5Address(reply);
					break;
			}
		}
		
		private void applyLineSettings()
		{
			// Restores the settings the proxy handshake changed on kb before the connection is
			// reported.
			kb.b(eol);
			kb.b(maxLineLength);
			kb.b(modeFlag);
		}
		
		internal void f(LibraryException error)
		{
			// A failed open fires a status event, records the error and reports the connect
			// failure through e(), which sets state to 0.
			if (error != null)
			{
				a("Remote host disconnected.", error);
				((ibp41d4)this).d(error);
				e(error);
				return;
			}
			c0();
			try
			{
				// Without a proxy type the connection completes at once. Otherwise the matching
				// first request is sent, and replies arrive through d(byte[], bool).
				if ((kc == null) || (kc.e() == 0))
				{
					onRemoteConnected();
				}
				else
				{
					// Clears the kb option that m() sets; completeConnection restores modeFlag
					// afterwards.
					kb.b(false);
					switch (kc.e())
					{
						case 1:
							// HTTP replies are read by line using ibp41d4.k as separator, and the
							// buffers are reset so that a fresh status line is expected.
							kb.b(ibp41d4.k);
							proxyResponse.c();
							proxyStatusLine = null;
							sendHttpConnect();
							break;
						case 2:
							// SOCKS4 and SOCKS4a replies are 8 bytes long.
							kb.b(8);
							sendSocks4Request();
							break;
						case 4:
							kb.b(8);
							sendSocks4aRequest();
							break;
						case 3:
							socksStep = 1;
							// The SOCKS5 method reply is 2 bytes long.
							kb.b(2);
							sendSocks5Greeting();
							break;
					}
				}
			}
			catch (LibraryException E)
			{
				((ibp41d4)this).d(E);
				// Only a blocking connect resets state here, which ends the loop in a(bool, bool).
				// kb is closed in both modes, and errors from the close are ignored.
				if (connectMode == 1)
				{
					state = 0;
				}
				try
				{
					kb.a(false, false);
				}
				catch (LibraryException E2)
				{
				}
			}
		}
		
		internal void d(byte[] data, bool complete)
		{
			// Nothing is delivered once base.u holds an error.
			if (base.u != null)
			{
				return;
			}
			if (state == 2)
			{
				// The first block after connecting is passed to t.a, whose result is stored in kr,
				// and acceptance is paused through q(false). Later blocks go to dataSink. Every
				// block, the first included, is raised through bq.
				if (kr == null)
				{
					kr = ((ibp41d4)this).t.a(data);
					q(false);
				}
				else
				{
					try
					{
						if (dataSink != null)
						{
							dataSink.ci(data);
						}
					}
					catch (System.Exception E)
					{
						((ibp41d4)this).d(E);
					}
				}
				bq(data, complete);
			}
			else
			{
				try
				{
					if ((kc == null) || (kc.e() == 0))
					{
						// Without a proxy, data can arrive before e(null) sets state 2. The thread
						// waits on x in 100 ms steps while kb.c() returns the same object and no
						// disconnect is under way, and redelivers the data once connected.
						object current = kb.c();
						while (((current == kb.c()) && (state != 3)))
						{
							SystemHelper.a(x, 100);
							if (state == 2)
							{
								d(data, complete);
								return;
							}
						}
					}
					else
					{
						switch (kc.e())
						{
							case 1:
								readHttpProxyResponse(data, complete);
								break;
							case 2:
							case 4:
								readSocks4Response(data, complete);
								break;
							case 3:
								readSocks5Response(data, complete);
								break;
						}
					}
				}
				catch (LibraryException E)
				{
					((ibp41d4)this).d(E);
					if (connectMode == 1)
					{
						state = 0;
					}
					try
					{
						kb.a(false, false);
					}
					catch (LibraryException E2)
					{
					}
				}
			}
		}
		
		internal void d(LibraryException error)
		{
			// Runs when the connection closes. A close while still connecting is reported as a
			// connect failure with base.u, or a default message if that is null; a close from
			// states 2 or 3 is reported as a disconnect.
			if (error != null)
			{
				((ibp41d4)this).d(error);
			}
			c2();
			ar = 0;
			if (state == 1)
			{
				if (base.u == null)
				{
					e(new LibraryException(0, "Could not establish connection."));
				}
				else
				{
					e(base.u);
				}
			}
			else if (state != 0)
			{
				c(base.u);
			}
			if (kc != null)
			{
				kc.a(false);
			}
		}
		
		internal void b(LibraryException error)
		{
			// Errors are passed to base.g only while connected.
			if (state == 2)
			{
				base.g(error);
			}
		}
		
		internal void cy()
		{
		}
		
		private bool startSsl(int timeout)
		{
			// Builds the managed or native negotiator from the stored SSL options, attaches it to
			// kb and starts kb if needed. With a positive timeout in seconds, it waits until ar
			// reaches 3. Example: 20 gives a deadline 20000 ms ahead, and each @as call gets the
			// time remaining. If state drops to 0 during the wait, error 32000 is thrown.
			lock (x)
			{
				IRequestChannel negotiator = null;
				if (useManagedSsl)
				{
					negotiator = new ibp41c7(sslClientMode);
				}
				else
				{
					negotiator = new ibp41dw(sslClientMode, useDefaultCredentials, a1(), az(), a5(), reuseSslSession, al);
				}
				negotiator.n(this);
				negotiator.i(kh);
				negotiator.h(ay());
				negotiator.k(sslSessionData);
				negotiator.m(sslOptions);
				negotiator.l(ki);
				// The expected peer name is the remote host in client mode and the local host in
				// server mode.
				negotiator.g(sslClientMode ? a6() : cf());
				negotiator.f(ah);
				kb.a(negotiator);
				try
				{
					if (!kb.q())
					{
						kb.a(true, true);
					}
				}
				catch (System.Exception E)
				{
					throw new LibraryException(E);
				}
				if (timeout > 0)
				{
					long stop = nsoftware.core.j2cs.ibp41o.a() + timeout * 1000;
					while (ar != 3)
					{
						if (state == 0)
						{
							throw new LibraryException(32000, "Remote host disconnected during SSL negotiation.");
						}
						@as((int)(stop-nsoftware.core.j2cs.ibp41o.a()));
					}
				}
				return true;
			}
		}

		private void onRemoteConnected()
		{
			// The firewall message is sent only when a proxy was used, before the general
			// completion message.
			if (kc != null && kc.e() != 0)
			{
				a("Firewall connection complete.", null);
			}
			a("Remote host connection complete.", null);
			completeConnection();
		}
		
		private void completeConnection()
		{
			try
			{
				// Data acceptance is paused while SSL is set up and is restored to acceptData at
				// the end.
				kb.f(false);
				bool cont = true;
				switch (kl)
				{
					case 3:
						//do nothing
						break;
					case 1:
						// The timeout is base.d seconds when base.e is non-zero, otherwise 20.
						cont = startSsl(base.e != 0 ? base.d : 20);
						break;
					case 2:
						switch (ar)
						{
							case 0:
								//do nothing
								break;
							// In deferred mode with ar at 1, ar moves to 2, ibp41d4.l is set on
							// kb, and reading resumes without reporting the connection; a later
							// call with ar at 2 starts SSL.
							case 1:
								ar = 2;
								kb.b(ibp41d4.l);
								kb.f(true);
								return;
							case 2:
								cont = startSsl(base.e != 0 ? base.d : 20);
								break;
						}
						break;
				}
				if (cont)
				{
					// The connection is reported through e(null) only when startSsl succeeded or
					// no SSL was due, and only after the line settings are restored.
					applyLineSettings();
					e(null);
					kb.b(modeFlag);
					kb.f(acceptData);
					SystemHelper.a(x);
				}
			}
			catch (LibraryException E)
			{
				((ibp41d4)this).d(E);
				// A failure during completion is reported as a connect failure, and kb is closed
				// with errors from the close ignored.
				e(E);
				try
				{
					kb.a(false, false);
				}
				catch (LibraryException E2)
				{
				}
			}
		}
		
		internal void ce()
		{
			// Calls SystemHelper.a(x), then waits on x in 100 ms steps until eventRelay.a()
			// reports completion or base.u holds an error.
			SystemHelper.a(x);
			while ((base.u == null) && (!eventRelay.a()))
			{
				SystemHelper.a(x, 100);
			}
		}
		
		public override void a8()
		{
			lock (x)
			{
				// c1() runs first, then a forced disconnect whose errors are ignored.
				c1();
				try
				{
					a(false, false);
				}
				catch (LibraryException E)
				{
				}
			}
		}
		
		internal void bf(string message)
		{
			a9(message);
		}
		
		public virtual void a9(string message)
		{
			// Calls from a thread other than base.h are queued on eventRelay and the caller blocks
			// in ce(). On base.h, or when no such thread is set, the message goes to the owner's
			// handler. The same pattern is used by the SSL and connection callbacks below.
			if (base.h != null && SystemHelper.a() != base.h)
			{
				eventRelay.a(message);
				ce();
			}
			else if (certificateHandler != null)
			{
				certificateHandler.a9(message);
			}
		}
		
		internal void a(byte[] certificate, string subject, string issuer, string status, bool[] accept)
		{
			ba(certificate, subject, issuer, status, accept);
		}
		
		public virtual void ba(byte[] certificate, string subject, string issuer, string status, bool[] accept)
		{
			if (base.h != null && SystemHelper.a() != base.h)
			{
				eventRelay.a(certificate, subject, issuer, status, accept);
				ce();
			}
			else
			{
				ibp41km cert = cz();
				// AcceptAnyServerCert accepts every certificate. Otherwise, when af is set and
				// acceptance is still false, a stored hash equal to the bytes of "*" accepts any
				// certificate, and any other hash must match the received certificate through
				// TextUtil.b. The owner's handler is called last and can still change accept[0].
				if (acceptAnyServerCert)
				{
					accept[0] = true;
				}
				else if (cert != null)
				{
					byte[] hash = cert.r();
					if (!accept[0] && hash.Length > 0)
					{
						if (TextUtil.a(hash, wildcardHash))
						{
							accept[0] = true;
						}
						else
						{
							accept[0] = TextUtil.b(hash, certificate);
						}
					}
				}
				// The received certificate is kept in ag, which cp() returns.
				ag = new ibp41km(certificate);
				if (certificateHandler != null)
				{
					certificateHandler.ba(certificate, subject, issuer, status, accept);
				}
			}
		}
		
		internal void a(LibraryException error)
		{
			if (base.h != null && SystemHelper.a() != base.h)
			{
				eventRelay.c(error);
				ce();
			}
			else
			{
				if (error == null)
				{
					// A successful handshake stores session data for the next negotiator. A
					// failure records the error and disconnects. In both cases ar becomes 3, which
					// ends the startSsl wait, and the connection is reported again if state is
					// already 2.
					a("SSL handshake complete.", base.u);
					sslSessionData = kb.t().j();
				}
				else
				{
					((ibp41d4)this).d(error);
					a("SSL connection broken.", base.u);
					try
					{
						a(false, false);
					}
					catch (LibraryException E)
					{
					}
				}
				this.ar = 3;
				if (state == 2)
				{
					e(null);
				}
			}
		}
		
		internal void a(LibraryException error, object first, object second)
		{
			if (base.h != null && SystemHelper.a() != base.h)
			{
				eventRelay.a(error, first, second);
				ce();
			}
			else
			{
				if (error != null)
				{
					((ibp41d4)this).d(error);
					a("SSL connection broken.", base.u);
				}
				else
				{
					a("SSL handshake complete.", base.u);
				}
				// With no recorded error, kb.ag is set and kb.h() runs; otherwise the connection
				// is closed, ignoring errors. ar = 3 then ends the startSsl wait.
				if (base.u == null)
				{
					kb.ag = true;
					kb.h();
				}
				else
				{
					try
					{
						a(false, false);
					}
					catch (LibraryException E)
					{
					}
				}
				this.ar = 3;
				if (state == 2)
				{
					e(null);
				}
			}
		}
		
		public void a(string message, LibraryException error)
		{
			// Status messages are sent to the base.h thread only when fireStatusFromMainThread is
			// set. A null error is reported as code 0 with "OK".
			if (fireStatusFromMainThread && base.h != null && SystemHelper.a() != base.h)
			{
				eventRelay.a(message, error);
				ce();
			}
			else
			{
				if (error == null)
				{
					bs(message, 0, "OK", ibp41d4.hx);
				}
				else
				{
					bs(message, error.b(), error.a(), ibp41d4.hx);
				}
			}
		}
		
		public void e(LibraryException error)
		{
			if (base.h != null && SystemHelper.a() != base.h)
			{
				eventRelay.a(error);
				ce();
			}
			else
			{
				// Sets state 2 on success or 0 on failure, tells kc the result, and fires the
				// connect event through br. The success path also calls cq().
				state = error == null ? 2 : 0;
				if (kc != null)
				{
					kc.a(state == 2);
				}
				if (error != null)
				{
					br(error.b(), error.a());
				}
				else
				{
					br(0, "OK");
					cq();
				}
			}
		}
		
		public void c(LibraryException error)
		{
			if (base.h != null && SystemHelper.a() != base.h)
			{
				eventRelay.b(error);
				ce();
			}
			else
			{
				// Resets SSL progress and state to 0, sends status and disconnect events, and
				// frees the SSL session unless it is to be reused.
				ar = 0;
				state = 0;
				if (kc != null)
				{
					kc.a(false);
				}
				a("Remote host disconnected.", error);
				if (error != null)
				{
					bt(error.b(), error.a());
				}
				else
				{
					bt(0, "OK");
				}
				if (!reuseSslSession)
				{
					cm();
				}
			}
		}

		/// <summary>
		/// These forwarders pass values to eventSink when the owner implements IDataEvents and
		/// otherwise do nothing. bs drops detail, and bv is empty. They are virtual so a subclass
		/// can replace them.
		/// </summary>
		public virtual void br(int code, string description) {
			if (eventSink != null) {
				eventSink.a(code, description);
			}
		}
		public virtual void bs(string message, int code, string description, string detail) {
			if (eventSink != null) {
				eventSink.a(message, code, description);
			}
		}
		public virtual void bq(byte[] data, bool complete) {
			if (eventSink != null) {
				eventSink.a(data, complete);
			}
		}
		public virtual void bv(int code, byte[] data) {
		}
		public override void bz(int code, string description) {
			if (eventSink != null) eventSink.c(code, description);
		}
		public virtual void cq() {
			if (eventSink != null) {
				eventSink.a();
			}
		}
		public virtual void bt(int code, string description) {
			if (eventSink != null) {
				eventSink.b(code, description);
			}
		}
		static ibp41gf() {
			httpVersion = "HTTP/1.0";
			// socks5Errors is indexed by SOCKS5 reply codes 1 to 8. socks4Errors is indexed by
			// SOCKS4 code minus 90, so 91 to 93 map to entries 1 to 3. wildcardHash holds the
			// bytes of "*", which ba() treats as accepting any server certificate.
			string[] socks5Messages = new string[9];
			socks5Messages[0] = ibp41d4.hx;
			socks5Messages[1] = "General SOCKS server failure.";
			socks5Messages[2] = "Connection not allowed by ruleset.";
			socks5Messages[3] = "Network unreachable.";
			socks5Messages[4] = "Host unreachable.";
			socks5Messages[5] = "Connection refused.";
			socks5Messages[6] = "TTL expired.";
			socks5Messages[7] = "Command not supported.";
			socks5Messages[8] = "Address type not supported.";
			socks5Errors = socks5Messages;
			string[] socks4Messages = new string[4];
			socks4Messages[0] = ibp41d4.hx;
			socks4Messages[1] = "Request rejected or failed.";
			socks4Messages[2] = "Request rejected because SOCKS server cannot connect to identd on the client.";
			socks4Messages[3] = "Request rejected because the client program and identd report different user-ids.";
			socks4Errors = socks4Messages;
			wildcardHash = nsoftware.core.j2cs.ibp41i.f("*");
		}
	}
}
