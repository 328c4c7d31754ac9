using System;
using System.Text;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Web;

using nsoftware.IBizPay;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.IBizPay{
	[Serializable]
		public class IBizPayIchargeException : IBizPayException {
		public IBizPayIchargeException() : base() { }
		public IBizPayIchargeException(string msg) : base(msg) { }
		public IBizPayIchargeException(string msg, Exception e) : base(msg, e) { }
		protected IBizPayIchargeException(SerializationInfo info, StreamingContext context) : base(info, context) { }

		[SecurityPermissionAttribute(SecurityAction.Demand, SerializationFormatter=true)]
		public override void GetObjectData(SerializationInfo info, StreamingContext context) {
			base.GetObjectData(info, context);
		}

		internal IBizPayIchargeException(LibraryException e) : base (e) { }

	}

	public class IchargeErrorEventArgs : EventArgs {
		public int ErrorCode { get { return _ErrorCode; } }
		internal int _ErrorCode = 0;
		public string Description { get { return _Description; } }
		internal string _Description = null;
		public IchargeErrorEventArgs() {}
	}

	public class IchargeSSLServerAuthenticationEventArgs : EventArgs {
		public byte[] CertEncodedB { get { return _CertEncodedB; } }
		internal byte[] _CertEncodedB = null;
		public string CertEncoded { get { return ibp41h.a(CertEncodedB); } }
		public string CertSubject { get { return _CertSubject; } }
		internal string _CertSubject = null;
		public string CertIssuer { get { return _CertIssuer; } }
		internal string _CertIssuer = null;
		public string Status { get { return _Status; } }
		internal string _Status = null;
		public bool Accept { get { return _Accept; } set { _Accept = value; } }
		internal bool _Accept = false;
		public IchargeSSLServerAuthenticationEventArgs() {}
	}

	public class IchargeSSLStatusEventArgs : EventArgs {
		public string Message { get { return _Message; } }
		internal string _Message = null;
		public IchargeSSLStatusEventArgs() {}
	}

	[LicenseProvider(typeof(IchargeExtraValues))]
		[DefaultEvent("OnSSLStatus")]
		public class Icharge : Component, IMessageSecureEvents {

		#region Event Handler Declarations
		private static readonly object licenseManagerLock = new object();
		public delegate void OnErrorHandler(object sender, IchargeErrorEventArgs e);
		public delegate void OnSSLServerAuthenticationHandler(object sender, IchargeSSLServerAuthenticationEventArgs e);
		public delegate void OnSSLStatusHandler(object sender, IchargeSSLStatusEventArgs e);

		internal ibp41hj obj = null;

		private string rtk;
		private System.ComponentModel.License lob;
		private OnErrorHandler errorHandler = null;
		private OnSSLServerAuthenticationHandler sslServerAuthenticationHandler = null;
		private OnSSLStatusHandler sslStatusHandler = null;

		private System.Windows.Forms.Control invoker = null;

		private static object GetHttpContextBase()
		{
			return System.Web.HttpContext.Current;
		}

		private static object GetHttpContext()
		{
			try {
				return GetHttpContextBase();
			} catch {
				return null;
			}
		}
		#endregion

		public Icharge() : this(null) { }

		private bool rtk_pass = false;
		public Icharge(System.ComponentModel.IContainer container) {
			System.ComponentModel.LicenseContext context;
			// If there is a design surface user, add this component to them
			if(container != null)
				container.Add(this);

			try {
				obj = new ibp41hj(this, this);
				obj.f("");
				obj.g(0);
				obj.q("");
				obj.n("");
				obj.g("");
				obj.m("");
				obj.a(false);
				obj.a7(30);
				obj.o("");
				obj.i("");
				obj.j("");
			} catch (LibraryException e) { }

			if (ibp41d4.a()) {
				rtk_pass = true;
				return;
			}

			if (GetHttpContext() != null && System.ComponentModel.LicenseManager.CurrentContext.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime) {
				lock(typeof(System.ComponentModel.LicenseManager))
				{
					context = System.ComponentModel.LicenseManager.CurrentContext;

					try {
						// Stop exceptions from escaping as TypeInitializationException
						System.ComponentModel.LicenseManager.CurrentContext = new ibp41fb();
						System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);
						System.ComponentModel.LicenseManager.Validate(typeof(Icharge), this);
					} catch(Exception) {
					} finally {
						System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
						System.ComponentModel.LicenseManager.CurrentContext = context;
					}
				}
			} else {
				lob = System.ComponentModel.LicenseManager.Validate(typeof(Icharge), this);
			}
		}

		private void MyDispose()
		{
			if (lob != null) {
				lob.Dispose();
				lob = null;
			}

			obj.Dispose();
		}

		[Browsable(false)]
		[DefaultValue("")]
		[Description("Runtime license key (derived automatically from the development license).")]
		[Category("ICharge")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public string RuntimeLicense {
			get {
				if (rtk != null && rtk.Length > 0) {
					return rtk;
				}
				try {
					int r = 0;
					rtk = ibp41dk.a(24, typeof(Icharge), ref r);
				} catch (Exception) {// due to a null license, etc
				}
				return rtk == null ? "" : rtk;
			}
			set {
				if (value != null && value.Length > 0)
					rtk = value;
				if (value == "-")
					rtk = null;
			}
		}

		protected override void Dispose(bool disposing)
		{
			try {
				MyDispose();
			} finally {
				base.Dispose(disposing);
			}
		}

		[ParenthesizePropertyName(true)]
			[Description("Information about the component. Click to visit the product web page.")]
			[DefaultValue("E-Payment Integrator V4 - www.payments-vendor.example")]
			[Editor(typeof(AboutIchargeTypeEditor), typeof(UITypeEditor))]
			public string About {
			get { return "E-Payment Integrator V4 [Build 3477]"; }
			set { }
		}

		[Description("Information about errors during data delivery.")]
			public event OnErrorHandler OnError {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { this.errorHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { this.errorHandler -= value; }
		}

		[Description("Fired after the server presents its certificate to the client.")]
			public event OnSSLServerAuthenticationHandler OnSSLServerAuthentication {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { this.sslServerAuthenticationHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { this.sslServerAuthenticationHandler -= value; }
		}

		[Description("Shows the progress of the secure connection.")]
			public event OnSSLStatusHandler OnSSLStatus {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { this.sslStatusHandler += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { this.sslStatusHandler -= value; }
		}

		#region InvokeSynchronization

		[Browsable(true)]
			[Description("If set to a valid Control, all event calls are synchronized through it.")]
			[DefaultValue(null)]
			public System.Windows.Forms.Control InvokeThrough {
			get { return invoker; }
			set { this.invoker = value; }
		}

		[Browsable(false),
			Description("Gets or sets an object that can be used to synchronize access to this component."),
			DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
			public object SyncRoot {
			get { return obj.dd(); }
			set { ((ibp41d4)obj).e(value); }
		}

		void IMessageSecureEvents.a(int errorCode, string description) {
			IchargeErrorEventArgs e;
			if (errorHandler != null) {
				e = new IchargeErrorEventArgs();
				e._ErrorCode = errorCode;
				e._Description = description;
				try {
					if (invoker != null && invoker.InvokeRequired) {
						lock (this) {
							IAsyncResult ar = invoker.BeginInvoke(errorHandler, new object[] {this, e});
							while (!ar.IsCompleted) SystemHelper.a(this, 10);
							invoker.EndInvoke(ar);
						}
					} else
						this.errorHandler(this, e);
				} catch (Exception fke) {
					LibraryException iex = new LibraryException(fke, -1, "External application error: " + fke.Message);
					((ibp41d4)obj).d(iex);
				}
			}
		}
		void ISecureEvents.ba(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept) {
			IchargeSSLServerAuthenticationEventArgs e;
			if (sslServerAuthenticationHandler != null) {
				e = new IchargeSSLServerAuthenticationEventArgs();
				e._CertEncodedB = certEncoded;
				e._CertSubject = certSubject;
				e._CertIssuer = certIssuer;
				e._Status = status;
				e._Accept = accept[0];
				try {
					if (invoker != null && invoker.InvokeRequired) {
						lock (this) {
							IAsyncResult ar = invoker.BeginInvoke(sslServerAuthenticationHandler, new object[] {this, e});
							while (!ar.IsCompleted) SystemHelper.a(this, 10);
							invoker.EndInvoke(ar);
						}
					} else
						this.sslServerAuthenticationHandler(this, e);
				} catch (Exception fke) {
					LibraryException iex = new LibraryException(fke, -1, "External application error: " + fke.Message);
					if (errorHandler != null) {
						IchargeErrorEventArgs ex = new IchargeErrorEventArgs();
						ex._ErrorCode = iex.b();
						ex._Description = iex.a();
						errorHandler(this, ex);
					}
					((ibp41d4)obj).d(iex);
				}
				accept[0] = e._Accept;
			}
		}
		void ISecureEvents.a9(string message) {
			IchargeSSLStatusEventArgs e;
			if (sslStatusHandler != null) {
				e = new IchargeSSLStatusEventArgs();
				e._Message = message;
				try {
					if (invoker != null && invoker.InvokeRequired) {
						lock (this) {
							IAsyncResult ar = invoker.BeginInvoke(sslStatusHandler, new object[] {this, e});
							while (!ar.IsCompleted) SystemHelper.a(this, 10);
							invoker.EndInvoke(ar);
						}
					} else
						this.sslStatusHandler(this, e);
				} catch (Exception fke) {
					LibraryException iex = new LibraryException(fke, -1, "External application error: " + fke.Message);
					if (errorHandler != null) {
						IchargeErrorEventArgs ex = new IchargeErrorEventArgs();
						ex._ErrorCode = iex.b();
						ex._Description = iex.a();
						errorHandler(this, ex);
					}
					((ibp41d4)obj).d(iex);
				}
			}
		}

		#endregion

		[Category("ICharge")]
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			[Description("Contains the customer's credit card information.")]
			[Browsable(true)] public EPCardType Card {

			get {
				ibp41ac retval = obj.z();
				if (retval != null) {
					return new EPCardType(retval);
				} else {
					return null;
				}
			}
			set {
				try {
					obj.a((value != null) ? value.Unwrap() : null);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeCard() {
			return Card != null;
		}

		[Category("ICharge")]
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			[Description("Contains the customer's name, address, and other identifying information.")]
			[Browsable(true)] public EPCustomer Customer {

			get {
				ibp41ki retval = obj.al();
				if (retval != null) {
					return new EPCustomer(retval);
				} else {
					return null;
				}
			}
			set {
				try {
					obj.a((value != null) ? value.Unwrap() : null);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeCustomer() {
			return Customer != null;
		}

		[Category("ICharge")]
			[Description("A set of properties related to proxy access.")]
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			[Browsable(true)] public Proxy Proxy {

			get {
				ibp41h1 retval = obj.by();
				if (retval != null) {
					return new Proxy(retval);
				} else {
					return null;
				}
			}
			set {
				try {
					obj.a((value != null) ? value.Unwrap() : null);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeProxy() {
			return Proxy != null;
		}
		[Category("ICharge")]
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			[Description("Contains the response to the authorization.")]
			[Browsable(true)] [ReadOnly(true)] public EPResponse Response {

			get {
				ibp41bw retval = obj.ao();
				if (retval != null) {
					return new EPResponse(retval);
				} else {
					return null;
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeResponse() {
			return false;
		}
		[Category("ICharge")]
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			[Description("A list of additional fields to send in the request.")]
			[Browsable(false)] public EPSpecialFieldList SpecialFields {
			get {
				return new EPSpecialFieldList(obj.an(), false);
			}
		}

		[Category("ICharge")]
			[Description("Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.")]
			[Editor(typeof(CertificateUITypeEditor), typeof(UITypeEditor))]
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			[Browsable(true)] public Certificate SSLAcceptServerCert {

			get {
				ibp41km retval = obj.cz();
				if (retval != null) {
					return new Certificate(retval);
				} else {
					return null;
				}
			}
			set {
				try {
					obj.a((value != null) ? value.Unwrap() : null);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeSSLAcceptServerCert() {
			return SSLAcceptServerCert != null;
		}

		[Category("ICharge")]
			[Description("The certificate to be used during SSL negotiation.")]
			[Editor(typeof(CertificateUITypeEditor), typeof(UITypeEditor))]
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			[Browsable(true)] public Certificate SSLCert {

			get {
				ibp41km retval = obj.av();
				if (retval != null) {
					return new Certificate(retval);
				} else {
					return null;
				}
			}
			set {
				try {
					obj.aw((value != null) ? value.Unwrap() : null);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeSSLCert() {
			return SSLCert != null;
		}

		[Category("ICharge")]
			[Description("The server certificate for the last established connection.")]
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
			[Browsable(true)] [ReadOnly(true)] public Certificate SSLServerCert {

			get {
				ibp41km retval = obj.cp();
				if (retval != null) {
					return new Certificate(retval);
				} else {
					return null;
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		private bool ShouldSerializeSSLServerCert() {
			return false;
		}

		[Category("ICharge")]
			[DefaultValue("")]
			[Description("Authorization code from a previous transaction.")]
			[Browsable(true)] public string AuthCode {

			get {
				string retval = obj.ah();
				return retval;
			}
			set {
				try {
					obj.f(value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[Category("ICharge")]
			[DefaultValue(IchargeGateways.gwNoGateway)]
			[Description("Gateway to process transactions with.")]
			[Browsable(true)] public IchargeGateways Gateway {

			get {
				int retval = obj.ac();
				return (IchargeGateways) retval;
			}
			set {
				try {
					obj.g((int)value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[Category("ICharge")]
			[DefaultValue("")]
			[Description("Default URL for a specific Gateway.")]
			[Browsable(true)] public string GatewayURL {

			get {
				string retval = obj.bl();
				return retval;
			}
			set {
				try {
					obj.q(value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[Category("ICharge")]
			[DefaultValue("")]
			[Description("Merchant-generated invoice number.")]
			[Browsable(true)] public string InvoiceNumber {

			get {
				string retval = obj.q();
				return retval;
			}
			set {
				try {
					obj.n(value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[Category("ICharge")]
			[DefaultValue("")]
			[Description("Merchant's Gateway login.")]
			[Browsable(true)] public string MerchantLogin {

			get {
				string retval = obj.m();
				return retval;
			}
			set {
				try {
					obj.g(value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[Category("ICharge")]
			[DefaultValue("")]
			[Description("Merchant's Gateway password.")]
			[Browsable(true)] public string MerchantPassword {

			get {
				string retval = obj.v();
				return retval;
			}
			set {
				try {
					obj.m(value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[Category("ICharge")]
			[DefaultValue(false)]
			[Description("Turns test mode on and off for transactions sent to the current Gateway.")]
			[Browsable(true)] public bool TestMode {

			get {
				bool retval = obj.ab();
				return retval;
			}
			set {
				try {
					obj.a(value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[Category("ICharge")]
			[DefaultValue(30)]
			[Description("A timeout for the component.")]
			[Browsable(true)] public int Timeout {

			get {
				int retval = obj.c4();
				return retval;
			}
			set {
				try {
					obj.a7(value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[Category("ICharge")]
			[DefaultValue("")]
			[Description("Purchase amount for an authorization transaction.")]
			[Browsable(true)] public string TransactionAmount {

			get {
				string retval = obj.ad();
				return retval;
			}
			set {
				try {
					obj.o(value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[Category("ICharge")]
			[DefaultValue("")]
			[Description("Description of goods purchased.")]
			[Browsable(true)] public string TransactionDesc {

			get {
				string retval = obj.aa();
				return retval;
			}
			set {
				try {
					obj.i(value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		[Category("ICharge")]
			[DefaultValue("")]
			[Description("Merchant-generated transaction Id used for all transactions.")]
			[Browsable(true)] public string TransactionId {

			get {
				string retval = obj.t();
				return retval;
			}
			set {
				try {
					obj.j(value);
				} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
			}
		}

		public void AddSpecialField(string name, string val) {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.d(name, val);
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public void AuthOnly() {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.p();
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public void AVSOnly() {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.u();
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public void Capture(string transactionId, string captureAmount) {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.b(transactionId, captureAmount);
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public string Config(string configurationString) {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				return obj.bj(configurationString);
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public void Credit(string transactionId, string creditAmount) {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.c(transactionId, creditAmount);
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public void Force(string voiceAuthCode) {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.p(voiceAuthCode);
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public string GetResponseVar(string name) {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				return obj.r(name);
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public void Interrupt() {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.ar();
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public void Reset() {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.ae();
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public void ResetSpecialFields() {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.r();
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public void Sale() {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.ag();
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

		public void VoidTransaction(string transactionId) {
			if (!rtk_pass) {
				nsoftware.core.ibp41dk.a(24, typeof(Icharge), rtk);
				rtk_pass = true;
			}

			try {
				obj.e(transactionId);
			} catch (LibraryException e) { throw new IBizPayIchargeException(e); }
		}

	}


	class IchargeExtraValues : System.ComponentModel.LicenseProvider {

		public override System.ComponentModel.License GetLicense(System.ComponentModel.LicenseContext context, Type type, object instance, bool allowExceptions) {
			int size = 0;
			ibp41i2 lic = null;
			string toSave;
			if (null == context)
				return null;
			else if (context.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime) {
				// Try to read the license from the context
				toSave = context.GetSavedLicenseKey(type, null);
				if (toSave != null) {
					lic = new ibp41i2(System.Text.Encoding.Default.GetBytes((String)(toSave + "\0")));
					Icharge o = (Icharge) instance;
					o.RuntimeLicense = toSave;
				}
				// If we did get one, return it
				if (lic != null) {
					return lic;
				}
			}
			if (lic == null) {
				toSave = null;
				try {
					toSave = ibp41dk.a(24, type, ref size);
				} catch(Exception) {
					// We can fail here for several reasons, for example, there is no license manager
				}
				if (toSave != null) {
					context.SetSavedLicenseKey(type, toSave);
				}
			}
			return new ibp41i2(null);
		}
	}

#if (!CF)
	[System.Runtime.InteropServices.ComVisible(false)]
#endif
	public class AboutIchargeTypeEditor : ibp41eo {
		public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, IServiceProvider provider, object value) {
			return this.a(24, context, provider, value);
		}
	}

}
