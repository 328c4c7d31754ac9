/*
 * Wraps an internal engine object, obj, in a designer-friendly Component that exposes 3-D Secure
 * cardholder authentication settings, results and operations. Property getters and setters forward
 * to calls on obj. Setters, and the public methods after a one-time license step, rethrow
 * LibraryException as IBizPayThreedsecureException. The engine reports card ranges, data packets,
 * server certificate checks and status back through the IRawDataEvents and ISecureEvents methods,
 * which turn them into .NET events, optionally marshaled onto a UI thread through InvokeThrough.
 * The constructor seeds the engine with defaults and validates the license, and Dispose releases
 * both again.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using nsoftware.core;

namespace nsoftware.IBizPay {
	/// <summary>
	///   The Threedsecure component allows the developer to authenticate the cardholder prior to authorizing payment.
	/// </summary>
	[System.ComponentModel.DefaultEvent("OnSSLStatus")]
	[System.ComponentModel.LicenseProviderAttribute(typeof(ThreedsecureExtraValues))]
	public class Threedsecure: System.ComponentModel.Component, nsoftware.core.IRawDataEvents
	{
		/// <summary>
		/// Engine instance that holds the component's settings and results. It is created with this
		/// component as both constructor arguments, and the explicit interface methods below raise
		/// this component's events.
		/// </summary>
		internal nsoftware.core.ibp41j9 obj;
		/// <summary>
		/// Cached runtime license key. Null or empty makes the RuntimeLicense getter try to compute
		/// it again, and the raw field value is what each public method passes to its one-time
		/// license call.
		/// </summary>
		private string rtk;
		/// <summary>
		/// License returned by LicenseManager.Validate in the non-web path. It stays null in the
		/// web path, and MyDispose disposes it.
		/// </summary>
		private System.ComponentModel.License lob = null;
		/// <summary>
		/// Set once the one-time license step has run, or when the constructor skipped licensing,
		/// so each public method performs that step at most once per instance.
		/// </summary>
		private bool rtk_pass = false;

		/// <summary>
		/// Token handed to both LicenseManager.LockContext and UnlockContext; unlocking needs the
		/// same object that locked, so it is one static instance.
		/// </summary>
		private static readonly object licenseManagerLock = new object();

		/// <summary>
		/// Kept in its own method so that a failure to load System.Web, which surfaces when this
		/// method is compiled or run, is raised inside GetHttpContext's try block instead of
		/// escaping into the constructor.
		/// </summary>
		private static object GetHttpContextBase() {
			return System.Web.HttpContext.Current;
		}
		
		/// <summary>
		/// Returns the current ASP.NET HttpContext, or null when there is none or System.Web cannot
		/// be reached; the constructor uses a non-null result to pick the web licensing path.
		/// </summary>
		private static object GetHttpContext() {
			try {
				return GetHttpContextBase();	
			} catch {
				return null;
			}
		}
		
		/// <summary>
		/// Runtime construction path: a null container means the component is not added to any
		/// container.
		/// </summary>
		public Threedsecure() : this((System.ComponentModel.IContainer)null) {
		}

		/// <summary>
		/// A non-null container comes from a designer or other host that sites the component, and
		/// the component registers itself there before the engine is created.
		/// </summary>
		public Threedsecure(System.ComponentModel.IContainer container) {
			bool isDesigner = container != null;
			if (isDesigner)
				container.Add(this);
			try{
				// Engine creation and all defaults share one try block. A LibraryException from
				// any call skips the remaining defaults and is swallowed, so licensing still runs;
				// if the engine constructor itself throws, obj stays null.
				obj = new nsoftware.core.ibp41j9(this, this);
				// Each call below is the one a property setter uses, so this seeds initial values:
				// empty strings for most text settings, "01" and "00" for CardExpMonth and
				// CardExpYear, "840" for CurrencyCode and MerchantCountryCode, "2" for
				// CurrencyExponent, "000000" for MerchantBankId, an empty RootCertificateB and 30
				// for Timeout. These equal the DefaultValue attributes on those properties.
				// ProtocolVersion and the Recur settings are not seeded here.
				obj.ar("");
				obj.o("");
				obj.u("");
				obj.ae("");
				obj.@as("01");
				obj.an("00");
				obj.aa("");
				obj.am("840");
				obj.w("2");
				obj.e("");
				obj.z("");
				obj.av("");
				obj.m("000000");
				obj.h("840");
				obj.x("");
				obj.t("");
				obj.s("");
				obj.l("");
				obj.f("");
				obj.a(new byte[0]);
				obj.ak("");
				obj.a7(30);
				obj.q("");
				obj.au("");
				obj.n("");
				obj.v("");
				obj.p("");
			}
			catch(nsoftware.core.LibraryException) {}

		#region Design-Time execution
			// When ibp41d4.a() returns true, licensing is skipped and rtk_pass is set, so the
			// public methods also skip their one-time license call.
			if (ibp41d4.a())
			{
				rtk_pass = true;
				return;
			}
			// Web path, taken only when an HttpContext exists and LicenseManager reports runtime
			// usage. Every other case, design time included, goes to the plain Validate in the
			// else branch, where a LicenseException from Validate propagates out of the
			// constructor.
			if ((GetHttpContext() != null)&&(System.ComponentModel.LicenseManager.CurrentContext.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime))
			{
				// Locking the LicenseManager type serializes this temporary swap of the
				// process-wide CurrentContext among threads that construct components at the same
				// time.
				lock(typeof(System.ComponentModel.LicenseManager)) {
					// Saved so the finally block can restore the caller's license context however
					// validation ends.
					System.ComponentModel.LicenseContext fob = System.ComponentModel.LicenseManager.CurrentContext;
					try {
						// Validation runs under an ibp41fb context. LockContext then keeps other
						// code from replacing CurrentContext until UnlockContext is called with
						// the same token.
						System.ComponentModel.LicenseManager.CurrentContext = new nsoftware.core.ibp41fb();
						System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);
						// The returned license is discarded and any exception, a LicenseException
						// included, is swallowed. In this path construction never fails on
						// licensing, and lob stays null.
						System.ComponentModel.LicenseManager.Validate(typeof(Threedsecure), this);
					}
					catch (Exception) {}
					finally {
						// Unlocking has to come before restoring fob, because LicenseManager
						// rejects changes to CurrentContext while the context is locked.
						System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
						System.ComponentModel.LicenseManager.CurrentContext = fob;
					}
				}
			}
			else
				lob =System.ComponentModel.LicenseManager.Validate(typeof(Threedsecure), this);
		#endregion
		}

		/// <summary>
		/// Releases the license first, then the engine. Nulling lob makes a repeated call skip the
		/// license part.
		/// </summary>
		private void MyDispose() 
		{
			if (lob != null) {
				lob.Dispose();
				lob = null;
			}
			obj.Dispose();
		}

		[Browsable(false)]
		[Description("Runtime license key (derived automatically from the development license).")]
		[Category("ThreeDSecure")]
		[DefaultValue("")]
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)]
		public string RuntimeLicense {
			// Fills rtk lazily. When it is null or empty, ibp41dk.a computes a key for this type.
			// dii exists only as the required ref argument, and its returned value is ignored. Any
			// exception leaves rtk as it was.
			get { 
				if (rtk == null || rtk.Length <= 0) 
				try {
					int dii = 0;
					rtk = ibp41dk.a(26, typeof(Threedsecure), ref dii);
				} catch(Exception) { }
				// Never returns null: a missing key reads as an empty string.
				return rtk == null ? "" : rtk;
			}
			// Null and empty values are ignored and keep the current key. "-" is first stored and
			// then cleared to null, so the next read runs the lazy computation above again. For
			// example, setting "-" and then reading RuntimeLicense triggers a fresh ibp41dk.a
			// call.
			set { if (value != null && value.Length > 0) rtk = value; if (value == "-") rtk = null; }
		}

		/// <summary>
		/// MyDispose runs first and base.Dispose runs in finally, so the component is still removed
		/// from its container and Disposed is still raised if releasing the engine or license
		/// throws.
		/// </summary>
		protected override void Dispose(bool disposing) {
			try {MyDispose();}
			finally {base.Dispose(disposing);}
		}

		#region About
		/// <summary>A suitable return string dependent on the version of the class.</summary>
		[ParenthesizePropertyName(true)]
		[Description("Information about the component. Click to visit the product web page.")]
		[Editor(typeof(AboutThreedsecureTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[DefaultValue("E-Payment Integrator V4 - www.vendor.example")]
		public string About
		{
			// Fixed build string, different from the DefaultValue text. The empty setter makes any
			// assignment, including designer-generated ones, a no-op.
			get { return "E-Payment Integrator V4 [Build 3477]"; }
			set {  }
		}
		#endregion

		#region Events

		/// <summary>
		/// Raised once for each card range the engine reports. The arguments carry start, end and
		/// action as strings, copied over in IRawDataEvents.a(string, string, string).
		/// </summary>
		public delegate void OnCardRangeHandler(object sender, ThreedsecureCardRangeEventArgs e);
		/// <summary>Fired when the response to a card range request is received.</summary>
		[Description("Fired when the response to a card range request is received.")]
		public event OnCardRangeHandler OnCardRange;

		/// <summary>
		/// Raised with the raw bytes of each packet received. The array reference is stored in the
		/// arguments unchanged.
		/// </summary>
		public delegate void OnDataPacketInHandler(object sender, ThreedsecureDataPacketInEventArgs e);
		/// <summary>Fired when receiving a data packet from the server.</summary>
		[Description("Fired when receiving a data packet from the server.")]
		public event OnDataPacketInHandler OnDataPacketIn;

		/// <summary>
		/// Counterpart of OnDataPacketIn for packets being sent, filled the same way by
		/// IRawDataEvents.b.
		/// </summary>
		public delegate void OnDataPacketOutHandler(object sender, ThreedsecureDataPacketOutEventArgs e);
		/// <summary>Fired when sending a data packet to the server.</summary>
		[Description("Fired when sending a data packet to the server.")]
		public event OnDataPacketOutHandler OnDataPacketOut;

		/// <summary>
		/// Raised for error codes passed to onError_3Dsecure and also for any exception thrown by
		/// another event's handler, which arrives here with code -1.
		/// </summary>
		public delegate void OnErrorHandler(object sender, ThreedsecureErrorEventArgs e);
		/// <summary>Information about errors during data delivery.</summary>
		[Description("Information about errors during data delivery.")]
		public event OnErrorHandler OnError;

		/// <summary>
		/// Handlers see the engine's proposed Accept decision and may change it. The final value is
		/// written back into the engine's array after they run.
		/// </summary>
		public delegate void OnSSLServerAuthenticationHandler(object sender, ThreedsecureSSLServerAuthenticationEventArgs e);
		/// <summary>Fired after the server presents its certificate to the client.</summary>
		[Description("Fired after the server presents its certificate to the client.")]
		public event OnSSLServerAuthenticationHandler OnSSLServerAuthentication;

		/// <summary>
		/// Designer default event, named by the DefaultEvent attribute on the class.
		/// </summary>
		public delegate void OnSSLStatusHandler(object sender, ThreedsecureSSLStatusEventArgs e);
		/// <summary>Shows the progress of the secure connection.</summary>
		[Description("Shows the progress of the secure connection.")]
		public event OnSSLStatusHandler OnSSLStatus;

		/// <summary>
		/// Control whose thread runs the event handlers when set. With null, handlers run on
		/// whatever thread the engine calls back on.
		/// </summary>
		private Control invoker;

		/// <summary>
		///   If set to a valid Control, all event calls are synchronized through it.
		/// </summary>
		[DefaultValue(null), Browsable(true)]
		[Description("If set to a valid Control, all event calls are synchronized through it.")]
		public Control InvokeThrough {
			get { return invoker; }
			set { invoker = value; }
		}

		/// <summary>
		///   Gets or sets an object that can be used to synchronize access to this component.
		/// </summary>
		[Browsable(false)]
		[Description("Gets or sets an object that can be used to synchronize access to this component.")]
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public object SyncRoot {
			// Reads and writes go to the engine, not to a field of this wrapper. The setter
			// reaches it through an ibp41d4 cast of obj.
			get { return obj.dd(); } 
			set { ((nsoftware.core.ibp41d4)obj).e(value); }
		}

		/// <summary>
		/// Card range callback. Arguments are built only when a handler is subscribed. If
		/// InvokeThrough is set and this thread is not its owner, the handler is queued with
		/// BeginInvoke while this thread holds the component lock and loops on SystemHelper.a(this,
		/// 10) until completion. EndInvoke then rethrows any handler exception here. Otherwise the
		/// handler runs inline.
		/// </summary>
		void IRawDataEvents.a(string rangeStart, string rangeEnd, string rangeAction)
		{
			if (OnCardRange != null)
			{
				ThreedsecureCardRangeEventArgs e = new ThreedsecureCardRangeEventArgs();
				e._RangeStart = rangeStart;
				e._RangeEnd = rangeEnd;
				e._RangeAction = rangeAction;
				try {
					if (invoker != null && invoker.InvokeRequired) {
						// Locking this allows one marshaled event per component at a time; another
						// engine thread raising an event through InvokeThrough waits here.
						lock (this) {
							IAsyncResult ar;
							ar = invoker.BeginInvoke(OnCardRange, new object[] {this, e});
						    while (!ar.IsCompleted) SystemHelper.a(this, 10);
							invoker.EndInvoke(ar);
						}
					}
					else
						OnCardRange(this, e);
				}
				catch (Exception ex) {
					// A handler exception becomes a LibraryException with code -1 and an "External
					// application error: " prefix. OnError is raised directly on this thread, not
					// through InvokeThrough, and the exception is then passed to the engine's d
					// method through an ibp41d4 cast.
					nsoftware.core.LibraryException _ex = new nsoftware.core.LibraryException(ex, -1, "External application error: " + ex.Message);
					if (OnError != null) {
						ThreedsecureErrorEventArgs err = new ThreedsecureErrorEventArgs();
						err._ErrorCode = _ex.b();
						err._Description = _ex.a();
						OnError(this, err);
					}
					((nsoftware.core.ibp41d4)obj).d(_ex);
				}
			}
		}

		/// <summary>
		/// Incoming packet callback, with the same subscription check, marshaling and error path as
		/// the card range callback.
		/// </summary>
		void IRawDataEvents.a(byte[] dataPacket)
		{
			if (OnDataPacketIn != null)
			{
				ThreedsecureDataPacketInEventArgs e = new ThreedsecureDataPacketInEventArgs();
				e._DataPacketB = dataPacket;
				try {
					if (invoker != null && invoker.InvokeRequired) {
						lock (this) {
							IAsyncResult ar;
							ar = invoker.BeginInvoke(OnDataPacketIn, new object[] {this, e});
						    while (!ar.IsCompleted) SystemHelper.a(this, 10);
							invoker.EndInvoke(ar);
						}
					}
					else
						OnDataPacketIn(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.LibraryException _ex = new nsoftware.core.LibraryException(ex, -1, "External application error: " + ex.Message);
					if (OnError != null) {
						ThreedsecureErrorEventArgs err = new ThreedsecureErrorEventArgs();
						err._ErrorCode = _ex.b();
						err._Description = _ex.a();
						OnError(this, err);
					}
					((nsoftware.core.ibp41d4)obj).d(_ex);
				}
			}
		}

		/// <summary>
		/// Outgoing packet callback, mirroring the incoming one but raising OnDataPacketOut.
		/// </summary>
		void IRawDataEvents.b(byte[] dataPacket)
		{
			if (OnDataPacketOut != null)
			{
				ThreedsecureDataPacketOutEventArgs e = new ThreedsecureDataPacketOutEventArgs();
				e._DataPacketB = dataPacket;
				try {
					if (invoker != null && invoker.InvokeRequired) {
						lock (this) {
							IAsyncResult ar;
							ar = invoker.BeginInvoke(OnDataPacketOut, new object[] {this, e});
						    while (!ar.IsCompleted) SystemHelper.a(this, 10);
							invoker.EndInvoke(ar);
						}
					}
					else
						OnDataPacketOut(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.LibraryException _ex = new nsoftware.core.LibraryException(ex, -1, "External application error: " + ex.Message);
					if (OnError != null) {
						ThreedsecureErrorEventArgs err = new ThreedsecureErrorEventArgs();
						err._ErrorCode = _ex.b();
						err._Description = _ex.a();
						OnError(this, err);
					}
					((nsoftware.core.ibp41d4)obj).d(_ex);
				}
			}
		}

		/// <summary>
		/// Raises OnError for a code and description with the same marshaling as the other events.
		/// If the OnError handler itself throws, OnError is not raised again, since that would call
		/// the failing handler a second time; the wrapped exception goes straight to the engine's d
		/// method.
		/// </summary>
		private void onError_3Dsecure(int errorCode, string description)
		{
			if (OnError != null)
			{
				ThreedsecureErrorEventArgs e = new ThreedsecureErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = description;
				try {
					if (invoker != null && invoker.InvokeRequired) {
						lock (this) {
							IAsyncResult ar;
							ar = invoker.BeginInvoke(OnError, new object[] {this, e});
						    while (!ar.IsCompleted) SystemHelper.a(this, 10);
							invoker.EndInvoke(ar);
						}
					}
					else
						OnError(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.LibraryException _ex = new nsoftware.core.LibraryException(ex, -1, "External application error: " + ex.Message);
					((nsoftware.core.ibp41d4)obj).d(_ex);
				}
			}
		}

		/// <summary>
		/// Server certificate callback. accept is a one-element array used as an in/out flag:
		/// accept[0] seeds e.Accept, handlers may change it, and the result is copied back. inv is
		/// true when no marshaling is needed, the same test the other callbacks write inline.
		/// </summary>
		void nsoftware.core.ISecureEvents.ba(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept)
		{
			if (OnSSLServerAuthentication != null)
			{
				ThreedsecureSSLServerAuthenticationEventArgs e = new ThreedsecureSSLServerAuthenticationEventArgs();
				e._CertEncodedB = certEncoded;
				e._CertSubject = certSubject;
				e._CertIssuer = certIssuer;
				e._Status = status;
				e._Accept = accept[0];
				try {
					bool inv;
					if (invoker != null) {
						 inv = !invoker.InvokeRequired;
					}else {
						inv = true;
					}
					if (!inv) {
						lock (this) {
							IAsyncResult ar;
							ar = invoker.BeginInvoke(OnSSLServerAuthentication, new object[] {this, e});
						    while (!ar.IsCompleted) SystemHelper.a(this, 10);
							invoker.EndInvoke(ar);
						}
					}
					else
						OnSSLServerAuthentication(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.LibraryException _ex = new nsoftware.core.LibraryException(ex, -1, "External application error: " + ex.Message);
					if (OnError != null) {
						ThreedsecureErrorEventArgs err = new ThreedsecureErrorEventArgs();
						err._ErrorCode = _ex.b();
						err._Description = _ex.a();
						OnError(this, err);
					}
					((nsoftware.core.ibp41d4)obj).d(_ex);
				}
				// Sits outside the try, so the write-back also happens after a handler threw,
				// returning whatever Accept held at that point. With no subscriber, accept[0]
				// keeps the value the engine passed in.
				accept[0] = e._Accept;
			}
		}

		/// <summary>
		/// Status message callback for the secure connection, with the same marshaling and error
		/// path as the other events.
		/// </summary>
		void nsoftware.core.ISecureEvents.a9(string message)
		{
			if (OnSSLStatus != null)
			{
				ThreedsecureSSLStatusEventArgs e = new ThreedsecureSSLStatusEventArgs();
				e._Message = message;
				try {
					if (invoker != null && invoker.InvokeRequired) {
						lock (this) {
							IAsyncResult ar;
							ar = invoker.BeginInvoke(OnSSLStatus, new object[] {this, e});
						    while (!ar.IsCompleted) SystemHelper.a(this, 10);
							invoker.EndInvoke(ar);
						}
					}
					else
						OnSSLStatus(this, e);
				}
				catch (Exception ex) {
					nsoftware.core.LibraryException _ex = new nsoftware.core.LibraryException(ex, -1, "External application error: " + ex.Message);
					if (OnError != null) {
						ThreedsecureErrorEventArgs err = new ThreedsecureErrorEventArgs();
						err._ErrorCode = _ex.b();
						err._Description = _ex.a();
						OnError(this, err);
					}
					((nsoftware.core.ibp41d4)obj).d(_ex);
				}
			}
		}

		#endregion
		#region Properties
		/// <summary>
		///   A collection of card ranges to be added to or removed from the cache.
		/// </summary>
		[Category("ThreeDSecure"), Browsable(false), Description("A collection of card ranges to be added to or removed from the cache.")]
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible)]
		public CardRangeList CardRanges{get {
				// Each read wraps the engine's current collection in a new CardRangeList, so two
				// reads return distinct wrapper objects.
				return new CardRangeList(obj.al(), true);
		}}

		/// <summary>
		///   A set of properties related to proxy access.
		/// </summary>
		[Description("A set of properties related to proxy access."), Browsable(true), Category("ThreeDSecure"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)]
		public Proxy Proxy {
			// Returns null when the engine holds no proxy settings, otherwise a new Proxy wrapper
			// on each read.
			get {
				ibp41h1 val = obj.by();
				return val != null ? new Proxy(val) : null;
			}
			// Null passes through; a non-null value is unwrapped to ibp41h1 and handed to the
			// engine through an ibp41hu cast of obj.
			set {
				try {
					((nsoftware.core.ibp41hu) obj).a(value != null ? (ibp41h1)value.Unwrap() : null);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}
		/// <summary>
		/// Designer convention: this method decides whether Proxy is written into generated code,
		/// here only when a proxy exists.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeProxy()
		{
			return this.Proxy != null;
		}

		/// <summary>
		///   Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.
		/// </summary>
		[Browsable(true), Category("ThreeDSecure"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content), Description("Instructs the component to unconditionally accept the server certificate that matches the supplied certificate."), Editor(typeof(CertificateUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public Certificate SSLAcceptServerCert {
			// Same null-or-new-wrapper pattern as Proxy, for the server certificate to accept.
			get {
				ibp41km val = obj.cz();
				return val != null ? new Certificate(val) : null;
			}
			set {
				try {
					((nsoftware.core.ibp41gf) obj).a(value != null ? (ibp41km)value.Unwrap() : null);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}
		/// <summary>
		/// Persisted by the designer only when a certificate is set.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeSSLAcceptServerCert()
		{
			return this.SSLAcceptServerCert != null;
		}

		/// <summary>
		///   The certificate to be used during SSL negotiation.
		/// </summary>
		[Browsable(true), Category("ThreeDSecure"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content), Description("The certificate to be used during SSL negotiation."), Editor(typeof(CertificateUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public Certificate SSLCert {
			// Client certificate for the secure connection; null when the engine holds none.
			get {
				ibp41km val = obj.av();
				return val != null ? new Certificate(val) : null;
			}
			set {
				try {
					obj.aw(value != null ? (ibp41km)value.Unwrap() : null);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}
		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeSSLCert()
		{
			return this.SSLCert != null;
		}

		/// <summary>
		///   The server certificate for the last established connection.
		/// </summary>
		[ReadOnly(true), Browsable(true), Category("ThreeDSecure"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content), Description("The server certificate for the last established connection.")]
		public Certificate SSLServerCert {
			// Read-only value held by the engine, wrapped anew on each read and null when there is
			// none.
			get { 
				ibp41km val = obj.cp();
				return val != null ? new Certificate(val) : null;
			}
		}
		/// <summary>
		/// Always false, so the designer never writes this read-only, connection-dependent value
		/// into generated code.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeSSLServerCert()
		{
			return false;
		}

		/// <summary>
		///   Fully qualified URL of an Access Control Server.
		/// </summary>
		[Category("ThreeDSecure"), ReadOnly(true), Browsable(false), Description("Fully qualified URL of an Access Control Server."), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), DefaultValue("")]
		public string ACSURL{
			// Read-only: no setter exists, so this value changes only inside the engine.
			get {
				return obj.w();
			}
		}

		/// <summary>
		///   Cardholder Authentication Verification Value.
		/// </summary>
		[DefaultValue(""), ReadOnly(true), Browsable(false), Description("Cardholder Authentication Verification Value."), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Category("ThreeDSecure")]
		public string AuthenticationCAVV{
			get {
				return obj.n();
			}
		}

		/// <summary>
		///   Indicates the algorithm used to generate the AuthenticationCAVV value.
		/// </summary>
		[Category("ThreeDSecure"), ReadOnly(true), Browsable(false), Description("Indicates the algorithm used to generate the AuthenticationCAVV value."), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), DefaultValue("")]
		public string AuthenticationCAVVAlgorithm{
			get {
				return obj.q();
			}
		}

		/// <summary>
		///   Contains the signing certificate for the PARes message returned by the ACS.
		/// </summary>
		[Category("ThreeDSecure"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Description("Contains the signing certificate for the PARes message returned by the ACS."), ReadOnly(true), Browsable(false)]
		public byte[] AuthenticationCertificateB{
			// Raw certificate bytes. AuthenticationCertificate returns the same engine value
			// converted through j2cs.ibp41h.a.
			get {
				return obj.y();
			}
		}

		/// <summary>
		///   Contains the signing certificate for the PARes message returned by the ACS.
		/// </summary>
		[Description("Contains the signing certificate for the PARes message returned by the ACS."), DefaultValue(""), Browsable(false), Category("ThreeDSecure"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public string AuthenticationCertificate{
			get {
				// Text view of the bytes AuthenticationCertificateB returns; there is no setter.
				return nsoftware.core.j2cs.ibp41h.a(obj.y());
			}
		}

		/// <summary>
		///   Value to be passed in the authorization message.
		/// </summary>
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), ReadOnly(true), Browsable(false), Description("Value to be passed in the authorization message."), Category("ThreeDSecure"), DefaultValue("")]
		public string AuthenticationECI{
			get {
				return obj.ac();
			}
		}

		/// <summary>
		///   Location where authentication errors are posted to.
		/// </summary>
		[Category("ThreeDSecure"), Browsable(true), Description("Location where authentication errors are posted to.")]
		[DefaultValue("")]
		public string AuthenticationErrorURL{
			// Reads and writes use differently named engine calls, here ae() and ar(string). Names
			// are reused across overloads: ae(string) writes BrowserUserAgentHeader. Match a
			// property to the constructor's defaults by its setter call, not its getter.
			get {
				return obj.ae();
			}
			set {
				try {
					obj.ar(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Indicates whether a transaction qualifies as an authenticated transaction.
		/// </summary>
		[ReadOnly(true), Browsable(false), Category("ThreeDSecure"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Description("Indicates whether a transaction qualifies as an authenticated transaction."), DefaultValue("")]
		public string AuthenticationStatus{
			get {
				return obj.ao();
			}
		}

		/// <summary>
		///   Date and time Payer Authentication Response message was signed by the ACS.
		/// </summary>
		[Category("ThreeDSecure"), ReadOnly(true), Browsable(false), Description("Date and time Payer Authentication Response message was signed by the ACS."), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), DefaultValue("")]
		public string AuthenticationTime{
			get {
				return obj.ax();
			}
		}

		/// <summary>
		///   HTTP accept header sent from the cardholder's browser.
		/// </summary>
		[Description("HTTP accept header sent from the cardholder's browser."), Category("ThreeDSecure"), Browsable(true), DefaultValue("")]
		public string BrowserAcceptHeader{
			get {
				return obj.am();
			}
			set {
				try {
					obj.o(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Indicates the type of cardholder device.
		/// </summary>
		[Category("ThreeDSecure"), Browsable(true), DefaultValue(""), Description("Indicates the type of cardholder device.")]
		public string BrowserDeviceCategory{
			get {
				return obj.af();
			}
			set {
				try {
					obj.u(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   HTTP user-agent header sent from the customer's browser.
		/// </summary>
		[Category("ThreeDSecure"), Browsable(true), Description("HTTP user-agent header sent from the customer's browser."), DefaultValue("")]
		public string BrowserUserAgentHeader{
			get {
				return obj.a4();
			}
			set {
				try {
					obj.ae(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Indicates whether the CardNumber can be authenticated.
		/// </summary>
		[Category("ThreeDSecure"), Browsable(false), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Description("Indicates whether the CardNumber can be authenticated."), ReadOnly(true), DefaultValue("")]
		public string CardEnrolled{
			get {
				return obj.u();
			}
		}

		/// <summary>
		///   Expiration month of the credit card specified in CardNumber.
		/// </summary>
		[Category("ThreeDSecure"), Description("Expiration month of the credit card specified in CardNumber."), Browsable(true), DefaultValue("01")]
		public string CardExpMonth{
			// Stored as text. The default is the two-character "01", and the value is forwarded
			// without local checks; a LibraryException from the engine surfaces as
			// IBizPayThreedsecureException.
			get {
				return obj.ag();
			}
			set {
				try {
					obj.@as(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Expiration year of the credit card specified in CardNumber.
		/// </summary>
		[Description("Expiration year of the credit card specified in CardNumber."), Category("ThreeDSecure"), DefaultValue("00"), Browsable(true)]
		public string CardExpYear{
			// Stored as text with the default "00", forwarded without local checks like
			// CardExpMonth.
			get {
				return obj.p();
			}
			set {
				try {
					obj.an(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Customer's credit card number to be authenticated.
		/// </summary>
		[Category("ThreeDSecure"), DefaultValue(""), Description("Customer's credit card number to be authenticated."), Browsable(true)]
		public string CardNumber{
			// Forwarded to the engine as given; no formatting or checking happens in this wrapper.
			get {
				return obj.r();
			}
			set {
				try {
					obj.aa(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Identifies the type of currency used by the merchant.
		/// </summary>
		[Description("Identifies the type of currency used by the merchant."), Category("ThreeDSecure"), Browsable(true), DefaultValue("840")]
		public string CurrencyCode{
			get {
				return obj.a9();
			}
			set {
				try {
					obj.am(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Minor units of currency.
		/// </summary>
		[DefaultValue("2"), Category("ThreeDSecure"), Description("Minor units of currency."), Browsable(true)]
		public string CurrencyExponent{
			get {
				return obj.ad();
			}
			set {
				try {
					obj.w(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Contains the data packet sent to the server.
		/// </summary>
		[Category("ThreeDSecure"), Browsable(false), Description("Contains the data packet sent to the server."), ReadOnly(true), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), DefaultValue("")]
		public string DataPacketOut{
			get {
				return obj.a2();
			}
		}

		/// <summary>
		///   The address of the Directory Server.
		/// </summary>
		[Browsable(true), Description("The address of the Directory Server."), Category("ThreeDSecure"), DefaultValue("")]
		public string DirectoryServerURL{
			get {
				return obj.ah();
			}
			set {
				try {
					obj.e(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Location where card range and enrollment verification errors are posted to.
		/// </summary>
		[Browsable(true), Category("ThreeDSecure"), DefaultValue(""), Description("Location where card range and enrollment verification errors are posted to.")]
		public string EnrollmentErrorURL{
			get {
				return obj.bg();
			}
			set {
				try {
					obj.z(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Contains an XML-formatted error packet after receiving an invalid response from the Directory or Access Control Server.
		/// </summary>
		[ReadOnly(true), Browsable(false), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), DefaultValue(""), Category("ThreeDSecure"), Description("Contains an XML-formatted error packet after receiving an invalid response from the Directory or Access Control Server.")]
		public string ErrorPacket{
			get {
				return obj.bi();
			}
		}

		/// <summary>
		///   Any data necessary to support additional features.
		/// </summary>
		[Browsable(true), Description("Any data necessary to support additional features."), Category("ThreeDSecure"), DefaultValue("")]
		public string Extension{
			// The getter calls @as(), the same name the constructor calls with "01". The string
			// overload writes CardExpMonth, while this no-argument one reads Extension.
			get {
				return obj.@as();
			}
			set {
				try {
					obj.av(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   The number which identifies the merchant's bank or processor.
		/// </summary>
		[DefaultValue("000000"), Browsable(true), Category("ThreeDSecure"), Description("The number which identifies the merchant's bank or processor.")]
		public string MerchantBankId{
			// Read with m() and written with m(string); the constructor seeds "000000" through the
			// same setter call.
			get {
				return obj.m();
			}
			set {
				try {
					obj.m(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Identifies the country where the merchant is located.
		/// </summary>
		[DefaultValue("840"), Category("ThreeDSecure"), Browsable(true), Description("Identifies the country where the merchant is located.")]
		public string MerchantCountryCode{
			get {
				return obj.v();
			}
			set {
				try {
					obj.h(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Contains the name of the merchant.
		/// </summary>
		[Description("Contains the name of the merchant."), Browsable(true), Category("ThreeDSecure"), DefaultValue("")]
		public string MerchantName{
			get {
				return obj.ap();
			}
			set {
				try {
					obj.x(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   A unique number used to identify the merchant within the VisaNet system.
		/// </summary>
		[Browsable(true), Category("ThreeDSecure"), Description("A unique number used to identify the merchant within the VisaNet system."), DefaultValue("")]
		public string MerchantNumber{
			get {
				return obj.o();
			}
			set {
				try {
					obj.t(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Merchant's password.
		/// </summary>
		[Browsable(true), Category("ThreeDSecure"), Description("Merchant's password."), DefaultValue("")]
		public string MerchantPassword{
			// Returned exactly as the engine holds it.
			get {
				return obj.ab();
			}
			set {
				try {
					obj.s(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Merchant's URL
		/// </summary>
		[Category("ThreeDSecure"), Browsable(true), Description("Merchant's URL"), DefaultValue("")]
		public string MerchantURL{
			get {
				return obj.bc();
			}
			set {
				try {
					obj.l(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Unique identification number for each message.
		/// </summary>
		[Category("ThreeDSecure"), Browsable(true), Description("Unique identification number for each message."), DefaultValue("")]
		public string MessageId{
			get {
				return obj.t();
			}
			set {
				try {
					obj.f(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Indicates the 3-D Secure protocol version.
		/// </summary>
		[Category("ThreeDSecure"), Description("Indicates the 3-D Secure protocol version."), Browsable(false), DefaultValue("1.0.2"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public string ProtocolVersion{
			// Not seeded by the constructor, so the starting value is whatever the engine holds,
			// while the DefaultValue attribute states "1.0.2".
			get {
				return obj.l();
			}
			set {
				try {
					obj.ai(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   The date after which no further authorizations should be performed.
		/// </summary>
		[Category("ThreeDSecure"), Browsable(false), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Description("The date after which no further authorizations should be performed."), DefaultValue("")]
		public string RecurEndDate{
			// The Recur settings are hidden from the designer and not seeded by the constructor.
			// This getter's j() and setter's k(string) differ in name, and k() without arguments
			// is what GetAuthenticationPacket calls.
			get {
				return obj.j();
			}
			set {
				try {
					obj.k(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   An integer indicating the minimum number of days between authorizations.
		/// </summary>
		[Category("ThreeDSecure"), Description("An integer indicating the minimum number of days between authorizations."), Browsable(false), DefaultValue(""), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public string RecurFrequency{
			// Described as an integer but typed as a string, so the caller supplies the number as
			// text, for example "30".
			get {
				return obj.a7();
			}
			set {
				try {
					obj.y(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   An integer indicating the maximum number of permitted authorizations for installment payments.
		/// </summary>
		[Category("ThreeDSecure"), Browsable(false), Description("An integer indicating the maximum number of permitted authorizations for installment payments."), DefaultValue(""), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public string RecurInstallments{
			// Typed as a string like RecurFrequency, so an installment count such as 12 is passed
			// as "12".
			get {
				return obj.be();
			}
			set {
				try {
					obj.ao(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Contains the response returned by the Directory Server or ACS.
		/// </summary>
		[DefaultValue(""), Description("Contains the response returned by the Directory Server or ACS."), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Category("ThreeDSecure"), Browsable(false), ReadOnly(true)]
		public string ResponsePacket{
			get {
				return obj.a0();
			}
		}

		/// <summary>
		///   Contains the certificate used to verify the signature of the PARes message returned by the ACS.
		/// </summary>
		[Category("ThreeDSecure"), Description("Contains the certificate used to verify the signature of the PARes message returned by the ACS."), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public byte[] RootCertificateB{
			get {
				return obj.bd();
			}
			// The incoming array is cloned, so later changes the caller makes to it do not alter
			// what was handed to the engine. Null passes through.
			set {
				try {
					obj.a(value != null ? (byte[]) value.Clone() : null);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Contains the certificate used to verify the signature of the PARes message returned by the ACS.
		/// </summary>
		[Browsable(true), Category("ThreeDSecure"), Description("Contains the certificate used to verify the signature of the PARes message returned by the ACS."), DefaultValue("")]
		public string RootCertificate{
			// Reads the same engine value as RootCertificateB, converted through j2cs.ibp41h.a.
			// The setter converts the string with the same-named helper before calling obj.a.
			get {
				return nsoftware.core.j2cs.ibp41h.a(obj.bd());
			}
			set {
				try {
					obj.a(nsoftware.core.j2cs.ibp41h.a(value));
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		/// Sets the root certificate from part of a buffer. value, offset and length go through
		/// TextUtil.h before reaching obj.a, the engine call name the other root certificate
		/// setters use.
		/// </summary>
		public void SetRootCertificate(byte[] value, int offset, int length)
		{
			try {
				obj.a(TextUtil.h(value, offset, length));
			}
			catch (LibraryException e) {
				throw new IBizPayThreedsecureException(e);
			}
		}

		/// <summary>
		///   Serial number indicating the state of the current card range cache.
		/// </summary>
		[Description("Serial number indicating the state of the current card range cache."), Browsable(true), Category("ThreeDSecure"), DefaultValue("")]
		public string SerialNumber{
			// Writable as well as readable; the value passes to the engine unchanged, and the
			// constructor seeds it empty.
			get {
				return obj.aa();
			}
			set {
				try {
					obj.ak(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   A timeout for the component.
		/// </summary>
		[Description("A timeout for the component."), Browsable(true), Category("ThreeDSecure"), DefaultValue(30)]
		public int Timeout{
			// Seeded to 30 by the constructor. No range check is made here, so zero or negative
			// values go straight to the engine.
			get {
				return obj.c4();
			}
			set {
				try {
					obj.a7(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Purchase amount to be authorized.
		/// </summary>
		[Category("ThreeDSecure"), DefaultValue(""), Description("Purchase amount to be authorized."), Browsable(true)]
		public string TransactionAmount{
			// Shares its summary with TransactionDisplayAmount but uses separate engine calls,
			// ba() and q(string) against i() and v(string), so the two values are stored
			// independently.
			get {
				return obj.ba();
			}
			set {
				try {
					obj.q(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Optionally contains the date of the transaction.
		/// </summary>
		[Description("Optionally contains the date of the transaction."), Browsable(true), Category("ThreeDSecure"), DefaultValue("")]
		public string TransactionDate{
			get {
				return obj.an();
			}
			set {
				try {
					obj.au(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Brief description of goods to be purchased.
		/// </summary>
		[DefaultValue(""), Description("Brief description of goods to be purchased."), Browsable(true), Category("ThreeDSecure")]
		public string TransactionDescription{
			get {
				return obj.z();
			}
			set {
				try {
					obj.n(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Purchase amount to be authorized.
		/// </summary>
		[Category("ThreeDSecure"), Description("Purchase amount to be authorized."), Browsable(true), DefaultValue("")]
		public string TransactionDisplayAmount{
			get {
				return obj.i();
			}
			set {
				try {
					obj.v(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Contains a unique transaction identifier.
		/// </summary>
		[Browsable(true), Description("Contains a unique transaction identifier."), Category("ThreeDSecure"), DefaultValue("")]
		public string TransactionId{
			get {
				return obj.ar();
			}
			set {
				try {
					obj.p(value);
				}
				catch (LibraryException e) {
					throw new IBizPayThreedsecureException(e);
				}
			}
		}

		/// <summary>
		///   Vendor-specific error code or explanatory text.
		/// </summary>
		[Category("ThreeDSecure"), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), ReadOnly(true), DefaultValue(""), Browsable(false), Description("Vendor-specific error code or explanatory text.")]
		public string VendorCode{
			// Read-only text from the engine; no setter exists.
			get {
				return obj.ak();
			}
		}
		#endregion
		#region Methods

		/// <summary>
		/// Each public method starts with the same one-time step. On the first call, while rtk_pass
		/// is false, ibp41dk.a is called with 26, this type and rtk, and rtk_pass is set so later
		/// calls skip it. The work then goes to the engine, here d(string) with responseData, and a
		/// LibraryException is rethrown as IBizPayThreedsecureException.
		/// </summary>
		public void CheckAuthenticationResponse(string responseData)
		{
			#region Design-Time Nag
			if (!rtk_pass) {
				// Uses the rtk field directly, not the RuntimeLicense getter, so a key that was
				// never read or set is passed as null.
				nsoftware.core.ibp41dk.a(26, typeof(Threedsecure), rtk);
				rtk_pass = true;
			}
			#endregion
			try {
				obj.d(responseData);
			}
			catch (LibraryException e) {
				throw new IBizPayThreedsecureException(e);
			}
		}

		/// <summary>
		/// Passes the configuration string to the engine's bj and returns its string result
		/// unchanged.
		/// </summary>
		public string Config(string configurationString)
		{
			#region Design-Time Nag
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(26, typeof(Threedsecure), rtk);
				rtk_pass = true;
			}
			#endregion
			try {
				return obj.bj(configurationString);
			}
			catch (LibraryException e) {
				throw new IBizPayThreedsecureException(e);
			}
		}

		/// <summary>
		/// Returns the engine's k() result. This no-argument k is distinct from the k(string)
		/// overload behind the RecurEndDate setter.
		/// </summary>
		public string GetAuthenticationPacket()
		{
			#region Design-Time Nag
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(26, typeof(Threedsecure), rtk);
				rtk_pass = true;
			}
			#endregion
			try {
				return obj.k();
			}
			catch (LibraryException e) {
				throw new IBizPayThreedsecureException(e);
			}
		}

		/// <summary>
		/// Forwards to the engine's a8(). Apart from the license step there is no locking here, so
		/// the call goes to the engine on whatever thread invokes it.
		/// </summary>
		public void Interrupt()
		{
			#region Design-Time Nag
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(26, typeof(Threedsecure), rtk);
				rtk_pass = true;
			}
			#endregion
			try {
				obj.a8();
			}
			catch (LibraryException e) {
				throw new IBizPayThreedsecureException(e);
			}
		}

		/// <summary>
		/// Forwards to aj(). Exceptions thrown by event handlers are reported through OnError and
		/// handed to the engine rather than thrown from the handler's call site.
		/// </summary>
		public void RequestCardRanges()
		{
			#region Design-Time Nag
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(26, typeof(Threedsecure), rtk);
				rtk_pass = true;
			}
			#endregion
			try {
				obj.aj();
			}
			catch (LibraryException e) {
				throw new IBizPayThreedsecureException(e);
			}
		}

		/// <summary>
		/// Forwards to bb(). The wrapper keeps no state of its own besides the license fields and
		/// InvokeThrough, so those are unaffected.
		/// </summary>
		public void Reset()
		{
			#region Design-Time Nag
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(26, typeof(Threedsecure), rtk);
				rtk_pass = true;
			}
			#endregion
			try {
				obj.bb();
			}
			catch (LibraryException e) {
				throw new IBizPayThreedsecureException(e);
			}
		}

		/// <summary>
		/// Forwards to bf() after the one-time license step. Results are read afterwards through
		/// the read-only properties, which query the engine on each access.
		/// </summary>
		public void VerifyEnrollment()
		{
			#region Design-Time Nag
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(26, typeof(Threedsecure), rtk);
				rtk_pass = true;
			}
			#endregion
			try {
				obj.bf();
			}
			catch (LibraryException e) {
				throw new IBizPayThreedsecureException(e);
			}
		}
		#endregion
	}
}
