/*
 * Exposes an internal E-Check engine, held in obj, as a designer-friendly component. Each public
 * property and method forwards to obj and rethrows the engine's CoreException as
 * IBizPayEcheckException. The engine calls back into this object through the sink methods a, ba
 * and a9. These build event args and raise OnError, OnSSLServerAuthentication and OnSSLStatus,
 * optionally on the InvokeThrough control's thread, and ba writes the handler's accept decision
 * back to the engine. Licensing runs once in the constructor through LicenseManager and
 * EcheckExtraValues, and each public method also checks the runtime key until that check first
 * succeeds.
 */
using System;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using System.Threading;
using nsoftware.core;
using ISSLEventSink = nsoftware.core.ISecureEvents;
using IEcheckEventSink = nsoftware.core.IMessageSecureEvents;
using CoreException = nsoftware.core.LibraryException;
using CoreBase = nsoftware.core.ibp41d4;
using CoreUtils = nsoftware.core.SystemHelper;
using EcheckCore = nsoftware.core.ibp41b6;
using BankData = nsoftware.core.ibp41ab;
using CustomerData = nsoftware.core.ibp41ki;
using ProxyData = nsoftware.core.ibp41h1;
using ResponseData = nsoftware.core.ibp41bw;
using CertificateData = nsoftware.core.ibp41km;

namespace nsoftware.IBizPay {
    /// <summary>
    /// The Echeck component allows you process E-Check transactions with various service providers.
    /// </summary>
    [DefaultEvent("OnSSLStatus")]
    [LicenseProvider(typeof(EcheckExtraValues))]
    public class Echeck : Component, IEcheckEventSink {
        /// <summary>
        /// The engine that holds all component state. Every property getter and setter and every
        /// method below reads or writes it, and it is created with this object as both of its
        /// constructor arguments so its callbacks come back here.
        /// </summary>
        internal EcheckCore obj;
        /// <summary>
        /// Cached runtime license key. It is filled by the RuntimeLicense setter, by
        /// EcheckExtraValues when a saved key exists at runtime, or lazily by the RuntimeLicense
        /// getter, and it is passed to CheckRuntimeKey by each public method.
        /// </summary>
        private string rtk;
        /// <summary>
        /// License returned by LicenseManager.Validate on the non-web path; held until MyDispose
        /// releases it.
        /// </summary>
        private License lob;

        /// <summary>
        /// Private token for LicenseManager.LockContext and UnlockContext, so the same owner that
        /// locks the context during the web licensing path can unlock it.
        /// </summary>
        private static readonly object licenseManagerLock = new object();

        /// <summary>
        /// Reads HttpContext.Current in a method of its own, so a failure to reach System.Web is
        /// raised when this method is called, inside the try of GetHttpContext, instead of in the
        /// constructor.
        /// </summary>
        private static object GetHttpContextBase() {
          return System.Web.HttpContext.Current;
        }    

        /// <summary>
        /// Returns the current web request context, or null outside a request or when the lookup
        /// throws. The constructor treats a non-null result as the signal to take the web licensing
        /// path.
        /// </summary>
        private static object GetHttpContext()
        {
          try
          {
            return GetHttpContextBase();
          }
          catch
          {
            return null;
          }
        }
        /// <summary>
        /// Same as constructing with no container.
        /// </summary>
        public Echeck() : this(null) {}

        /// <summary>
        /// True once the runtime key check has passed, or from construction when CoreBase reports
        /// license checks disabled. Every public method tests it so that CheckRuntimeKey stops
        /// running after its first success.
        /// </summary>
        private bool rtk_pass = false;
        public Echeck(IContainer container) {
            // Adding this component to a supplied container lets the container's disposal dispose
            // it too.
            if (null != container) {
                container.Add(this);
            }
            // Pushes starting values into the engine: empty strings, gateway 0, test mode off and
            // a timeout of 30. A CoreException thrown here is swallowed, so construction still
            // reaches the licensing step.
            try {
                obj = new EcheckCore(this, this) ;
                obj.set_CheckNumber("") ;
                obj.set_Gateway(0) ;
                obj.set_GatewayURL("") ;
                obj.set_InvoiceNumber("") ;
                obj.set_LicenseDOB("") ;
                obj.set_LicenseNumber("") ;
                obj.set_LicenseState("") ;
                obj.set_MerchantLogin("") ;
                obj.set_MerchantPassword("") ;
                obj.set_SSN("") ;
                obj.set_TestMode(false) ;
                obj.set_Timeout(30) ;
                obj.set_TransactionAmount("") ;
                obj.set_TransactionDesc("") ;
            }
            catch (CoreException) {
            }
            // Picks one of three licensing paths. If checks are disabled, the key is marked as
            // passed. Inside a web request at runtime, validation runs under a temporary
            // RuntimeLicenseContext. Otherwise the normal LicenseManager.Validate runs and its
            // License is kept in lob.
            if (CoreBase.IsLicenseCheckDisabled())
            {
              rtk_pass = true;
            }
            else if ((GetHttpContext() != null) && (LicenseManager.CurrentContext.UsageMode == LicenseUsageMode.Runtime))
            {
              // Holds the monitor on the LicenseManager type for the whole context swap, so
              // concurrent constructors on other request threads cannot interleave their changes
              // to the shared CurrentContext.
              Monitor.Enter(typeof(LicenseManager));
              LicenseContext licenseContext = null;
              try
              {
                licenseContext = LicenseManager.CurrentContext;
                // Installs a fresh RuntimeLicenseContext just for this validation, after saving
                // the old one. Locking the context then stops other code from replacing it until
                // finally restores it.
                LicenseManager.CurrentContext = new RuntimeLicenseContext();
                LicenseManager.LockContext(licenseManagerLock);
                // On this path the returned License is not stored and any validation exception is
                // swallowed. So lob stays null, rtk_pass stays false, and the runtime key is
                // checked at the first public method call.
                LicenseManager.Validate(typeof(Echeck), this);
              }
              catch (Exception)
              {
              }
              finally
              {
                // Undoes the setup in reverse order: unlock the context, restore the saved
                // context, then release the monitor. Running in finally keeps this true even when
                // Validate throws.
                LicenseManager.UnlockContext(licenseManagerLock);
                LicenseManager.CurrentContext = licenseContext;
                Monitor.Exit(typeof(LicenseManager));
              }
            }
            else
            {
              // Validate consults EcheckExtraValues, the provider named in the class attribute;
              // the License it grants is kept until disposal.
              lob = LicenseManager.Validate(typeof(Echeck), this); 
            }
        }
        /// <summary>
        /// Releases the license and the engine before base Component disposal; finally makes sure
        /// base disposal still runs if MyDispose throws.
        /// </summary>
        protected override void Dispose(bool disposing) {
            try {
                MyDispose();
            } finally {
                base.Dispose(disposing);
            }
        }
        
        /// <summary>
        /// Disposes lob and nulls it, so a second call skips it. The engine's Dispose is called on
        /// every call.
        /// </summary>
        private void MyDispose() {
            
              if (lob != null) {
                lob.Dispose();
                lob = null;
              }
            obj.Dispose();
        }
        
        /// <summary>
        /// Runtime license key (derived automatically from the development license).
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Category("ECheck"), Description("Runtime license key (derived automatically from the development license)."), DefaultValue("")]
        public string RuntimeLicense {
            get {
                // A non-empty cached key is returned as is. Otherwise LicenseHelper derives one
                // and the result is cached, and "" is returned when it produced nothing or threw.
                // Each later read can retry the derivation until a key is found.
                if (rtk != null && rtk.Length > 0) return rtk;
                try {
                    int lic_error = 0;
                    rtk = LicenseHelper.GetRuntimeKey(30, typeof(Echeck), ref lic_error);
                } catch( Exception ) {
                }
                return (rtk == null) ? "" : rtk;
            }
            set {
                // Null or empty input leaves the cached key unchanged. The string "-" clears it:
                // the first test stores "-" because its length is 1, then the second test sets rtk
                // to null, so the next get derives a key again.
                if (value != null && value.Length > 0)
                  rtk = value;
                if (value == "-")
                  rtk = null;
            }
        }
        
        [ParenthesizePropertyName(true)]
        [Description("Information about the component. Click to visit the product web page.")]
        [DefaultValue("E-Payment Integrator V4 - www.vendor.example")]
        [Editor(typeof(AboutEcheckTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string About {
            // Fixed text for display in the Properties window; the setter discards any input so
            // the designer can show the property without it changing.
            get {
                return "E-Payment Integrator V4 [Build 3477]";
            }
            set {  }
        }
        

        /// <summary>   Information about errors during data delivery. </summary>
        public delegate void OnErrorHandler(object sender, EcheckErrorEventArgs e);

        /// <summary>   Information about errors during data delivery. </summary>
        [Description("Information about errors during data delivery.")]
        public event OnErrorHandler OnError;

        /// <summary>   Fired after the server presents its certificate to the client.</summary>
        public delegate void OnSSLServerAuthenticationHandler(object sender, EcheckSSLServerAuthenticationEventArgs e);

        /// <summary>   Fired after the server presents its certificate to the client.</summary>
        [Description("Fired after the server presents its certificate to the client.")]
        public event OnSSLServerAuthenticationHandler OnSSLServerAuthentication;

        /// <summary>   Shows the progress of the secure connection.  </summary>
        public delegate void OnSSLStatusHandler(object sender, EcheckSSLStatusEventArgs e);

        /// <summary>   Shows the progress of the secure connection.  </summary>
        [Description("Shows the progress of the secure connection.")]
        public event OnSSLStatusHandler OnSSLStatus;

        /// <summary>
        /// If set to a valid Control, all event calls are synchronized through it.
        /// </summary>
        [Browsable(true), DefaultValue(null)]
        [Description("If set to a valid Control, all event calls are synchronized through it.")]    
        public Control InvokeThrough {
            get { return invoker; }
            // Stored as given; each event raiser checks it and its InvokeRequired before deciding
            // whether to marshal.
            set { invoker = value; }
        }
    
        /// <summary>
        /// Null means handlers run directly on whichever thread the engine calls back on.
        /// </summary>
        private Control invoker;

        /// <summary>   An object that can be used to synchronize access to the runtime.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Description("Gets or sets an object that can be used to synchronize access to this component.")]    
        public object SyncRoot {
            get {
                // Storage for the sync object lives in the engine, so reads and writes here pass
                // straight through.
                return obj.GetSyncRoot();
            }
            set {
                obj.SetSyncRoot(value);
            }
        }
        
        
        /// <summary>
        /// Engine error callback; forwards the code and text to fireError.
        /// </summary>
        void IEcheckEventSink.a(int errorCode, string description) { fireError(errorCode, description); }

        /// <summary>
        /// Raises OnError only when a handler is attached. If a control is set and marshalling is
        /// needed, the handler is queued with BeginInvoke and this thread sleeps through
        /// CoreUtils.Sleep between completion checks. Any exception from the handler is wrapped
        /// with code -1 and passed to obj.RaiseError.
        /// </summary>
        private void fireError(int errorCode, string description) {
            if (OnError != null) {
                EcheckErrorEventArgs e = new EcheckErrorEventArgs();
                e._ErrorCode = errorCode;
                e._Description = description;
                try {
                    if (invoker != null && invoker.InvokeRequired) {
                        // Locking on this object serializes marshalled events raised from several
                        // worker threads, so only one waits on the control at a time.
                        lock(this) {
                            IAsyncResult result = invoker.BeginInvoke(OnError, new object[] {this, e});
                            while (!result.IsCompleted) CoreUtils.Sleep(this, 10);
                            // EndInvoke rethrows an exception thrown by the handler on the
                            // control's thread, which sends it to the catch below.
                            invoker.EndInvoke(result);
                        }
                    } else {
                        OnError(this, e);
                    }
                } catch(Exception le) {
                    // Unlike the SSL callbacks, a failure here is not reported through OnError
                    // again, because OnError is the handler that failed. It goes to the engine
                    // only.
                    CoreException exception = new CoreException(le, -1, "External application error: " + le.Message);
                    obj.RaiseError(exception) ;
                }
            }
        }
    
        
        /// <summary>
        /// Certificate callback from the engine. accept is a one-element array that carries the
        /// verdict both ways: its first slot seeds e.Accept, and after the handler runs it receives
        /// e.Accept. With no handler attached, accept is left exactly as the engine set it.
        /// </summary>
        void ISSLEventSink.ba(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept) {
            if (OnSSLServerAuthentication != null) {
                EcheckSSLServerAuthenticationEventArgs e = new EcheckSSLServerAuthenticationEventArgs();
                e._CertEncodedB = certEncoded;
                e._CertSubject = certSubject;
                e._CertIssuer = certIssuer;
                e._Status = status;
                // Seeding from the engine's current verdict means a handler that never touches
                // Accept keeps the engine's decision.
                e._Accept = accept[0];
                try {
                    // Same marshalling as fireError: BeginInvoke, polled wait under lock, and
                    // EndInvoke to surface handler exceptions.
                    if (invoker != null && invoker.InvokeRequired) {
                        lock(this) {
                            IAsyncResult result = invoker.BeginInvoke(OnSSLServerAuthentication, new object[] {this, e});
                            while (!result.IsCompleted) CoreUtils.Sleep(this, 10);
                            invoker.EndInvoke(result);
                        }
                    } else {
                        OnSSLServerAuthentication(this, e);
                    }
                } catch(Exception le) {
                    CoreException exception = new CoreException(le, -1, "External application error: " + le.Message);
                    // A failing handler is reported through OnError first, called directly and not
                    // marshalled, and is then passed to obj.RaiseError.
                    if (OnError != null) {
                        EcheckErrorEventArgs err = new EcheckErrorEventArgs();
                        err._ErrorCode = exception.Code(); err._Description = exception.Message;
                        OnError(this, err);
                    }
                    obj.RaiseError(exception);
                }
                // Runs after the catch too, so the verdict is written back even when the handler
                // threw, carrying whatever Accept held at that point.
                accept[0] = e._Accept;
            }
        }
        /// <summary>
        /// SSL progress callback from the engine. It uses the same marshalling and error reporting
        /// as ba but writes nothing back.
        /// </summary>
        void ISSLEventSink.a9(string message) {
            if (OnSSLStatus != null) {
                EcheckSSLStatusEventArgs e = new EcheckSSLStatusEventArgs();
                e._Message = message;
                try {
                    if (invoker != null && invoker.InvokeRequired) {
                        lock(this) {
                            IAsyncResult result = invoker.BeginInvoke(OnSSLStatus, new object[] {this, e});
                            while (!result.IsCompleted) CoreUtils.Sleep(this, 10);
                            invoker.EndInvoke(result);
                        }
                    } else {
                        OnSSLStatus(this, e);
                    }
                } catch(Exception le) {
                    // Wrapped with code -1; the same code is what OnError receives through
                    // exception.Code().
                    CoreException exception = new CoreException(le, -1, "External application error: " + le.Message);
                    if (OnError != null) {
                        EcheckErrorEventArgs err = new EcheckErrorEventArgs();
                        err._ErrorCode = exception.Code(); err._Description = exception.Message;
                        OnError(this, err);
                    }
                    obj.RaiseError(exception);
                }
            }
        }


        #region Properties
        /// <summary>   Bank account and routing information for an electronic check transaction. </summary>
        [Browsable(true)]
        [Category("ECheck"),  Description("Bank account and routing information for an electronic check transaction.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public EPBank Bank {
            // Each read builds a new EPBank wrapper around the engine's data, or returns null when
            // the engine holds none. The setter passes the wrapper's unwrapped data, or null to
            // clear it.
            get { BankData ret = obj.get_AccountInfoField(); return ret == null ? null : new EPBank(ret); }
            set { try {obj.set_AccountInfoField(value == null ? null : value.Unwrap());}catch (CoreException e) {throw new IBizPayEcheckException(e);} }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeBank() { return (Bank != null); }

        /// <summary>   Contains the customer's name, address, and other identifying information. </summary>
        [Browsable(true)]
        [Category("ECheck"),  Description("Contains the customer's name, address, and other identifying information.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public EPCustomer Customer {
            // Customer follows the same wrapping pattern as Bank: a new EPCustomer around engine
            // data on each read, unwrapped data or null on write.
            get { CustomerData ret = obj.get_CustomerField(); return ret == null ? null : new EPCustomer(ret); }
            set { try {obj.set_CustomerField(value == null ? null : value.Unwrap());}catch (CoreException e) {throw new IBizPayEcheckException(e);} }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeCustomer() { return (Customer != null); }

        /// <summary>   A set of properties related to proxy access. </summary>
        [Browsable(true)]
        [Category("ECheck"),  Description("A set of properties related to proxy access.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public Proxy Proxy {
            // Proxy follows the same wrapping pattern: a new wrapper on each read, unwrapped data
            // or null on write.
            get { ProxyData ret = obj.get_ProxyField(); return ret == null ? null : new Proxy(ret); }
            set { try {obj.set_ProxyField(value == null ? null : value.Unwrap());}catch (CoreException e) {throw new IBizPayEcheckException(e);} }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeProxy() { return (Proxy != null); }

        /// <summary>   Contains the response to the authorization. </summary>
        [Browsable(true), ReadOnly(true)]
        [Category("ECheck"),  Description("Contains the response to the authorization.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public EPResponse Response {
            // Read-only output filled by the engine; a new EPResponse wrapper is built on each
            // read.
            get { ResponseData ret = obj.get_ResponseField(); return ret == null ? null : new EPResponse(ret); }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeResponse() { return false; }

        /// <summary>   A list of additional fields to send in the request. </summary>
        [Browsable(false)]
        [Category("ECheck"),  Description("A list of additional fields to send in the request.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public EPSpecialFieldList SpecialFields {
            // Returns a new list wrapper over the engine's special-field collection on every read.
            // This property has no setter; entries are changed through AddSpecialField and
            // ResetSpecialFields.
            get { return new EPSpecialFieldList(obj.get_SpecialFields(), false); }
        }

        /// <summary>   Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.</summary>
        [Browsable(true)]
        [Category("ECheck"),  Description("Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Editor(typeof(CertificateUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public Certificate SSLAcceptServerCert {
            // Holds a certificate the engine is given to accept. A new Certificate wrapper is
            // built on each read, and null clears it on write.
            get { CertificateData ret = obj.get_SSLAcceptServerCertField(); return ret == null ? null : new Certificate(ret); }
            set { try {obj.set_SSLAcceptServerCertField(value == null ? null : value.Unwrap());}catch (CoreException e) {throw new IBizPayEcheckException(e);} }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeSSLAcceptServerCert() { return (SSLAcceptServerCert != null); }

        /// <summary>   The certificate to be used during SSL negotiation. </summary>
        [Browsable(true)]
        [Category("ECheck"),  Description("The certificate to be used during SSL negotiation.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Editor(typeof(CertificateUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public Certificate SSLCert {
            // Client certificate passed to the engine for SSL negotiation; uses the same wrap and
            // unwrap pattern as the other certificate properties.
            get { CertificateData ret = obj.get_SSLCertField(); return ret == null ? null : new Certificate(ret); }
            set { try {obj.set_SSLCertField(value == null ? null : value.Unwrap());}catch (CoreException e) {throw new IBizPayEcheckException(e);} }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeSSLCert() { return (SSLCert != null); }

        /// <summary>   The server certificate for the last established connection. </summary>
        [Browsable(true), ReadOnly(true)]
        [Category("ECheck"),  Description("The server certificate for the last established connection.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public Certificate SSLServerCert {
            // Read-only certificate reported by the engine for its last connection; never
            // serialized.
            get { CertificateData ret = obj.get_SSLServerCertField(); return ret == null ? null : new Certificate(ret); }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeSSLServerCert() { return false; }

        /// <summary>   Indicates the check number to use for a transaction.  </summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("Indicates the check number to use for a transaction.")]
        public string CheckNumber {
              // The string properties from here on share one pattern: the getter returns the
              // engine value directly, and the setter rethrows the engine's rejection as
              // IBizPayEcheckException.
              get { return obj.get_CheckNumber(); }
              set { try { obj.set_CheckNumber(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Gateway to process transactions with. </summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(EcheckGateways.gwNoGateway),  Description("Gateway to process transactions with.")]
        public EcheckGateways Gateway {
              // The engine stores the gateway as an int. The cast maps it to EcheckGateways in
              // both directions, and an int without a matching member is returned by the getter
              // unchanged.
              get { return (EcheckGateways) obj.get_Gateway(); }
              set { try { obj.set_Gateway((int) value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Default URL for a specific Gateway. </summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("Default URL for a specific Gateway.")]
        public string GatewayURL {
              get { return obj.get_GatewayURL(); }
              set { try { obj.set_GatewayURL(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Merchant-generated invoice number. </summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("Merchant-generated invoice number.")]
        public string InvoiceNumber {
              get { return obj.get_InvoiceNumber(); }
              set { try { obj.set_InvoiceNumber(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Customer's Date of Birth as indicated on his driver's license.</summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("Customer's Date of Birth as indicated on his driver's license.")]
        public string LicenseDOB {
              get { return obj.get_LicenseDOB(); }
              set { try { obj.set_LicenseDOB(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Customer's drivers license number. </summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("Customer's drivers license number.")]
        public string LicenseNumber {
              get { return obj.get_LicenseNumber(); }
              set { try { obj.set_LicenseNumber(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   State in which customer's drivers license was issued. </summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("State in which customer's drivers license was issued.")]
        public string LicenseState {
              get { return obj.get_LicenseState(); }
              set { try { obj.set_LicenseState(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Merchant's Gateway login. </summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("Merchant's Gateway login.")]
        public string MerchantLogin {
              get { return obj.get_MerchantLogin(); }
              set { try { obj.set_MerchantLogin(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Merchant's Gateway password. </summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("Merchant's Gateway password.")]
        public string MerchantPassword {
              get { return obj.get_MerchantPassword(); }
              set { try { obj.set_MerchantPassword(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Customer's Social Security Number</summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("Customer's Social Security Number")]
        public string SSN {
              get { return obj.get_SSN(); }
              set { try { obj.set_SSN(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Turns test mode on and off for transactions sent to the current Gateway.</summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(false),  Description("Turns test mode on and off for transactions sent to the current Gateway.")]
        public bool TestMode {
              get { return obj.get_TestMode(); }
              set { try { obj.set_TestMode(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   A timeout for the component. </summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(30),  Description("A timeout for the component.")]
        public int Timeout {
              // Passed through as an int; the constructor starts it at 30.
              get { return obj.get_Timeout(); }
              set { try { obj.set_Timeout(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Purchase amount for an authorization or retry transaction. Not used for reversals.</summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("Purchase amount for an authorization or retry transaction. Not used for reversals.")]
        public string TransactionAmount {
              // Kept as a string and passed to the engine unchanged, so any parsing or format
              // checking happens in the engine.
              get { return obj.get_TransactionAmount(); }
              set { try { obj.set_TransactionAmount(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }

        /// <summary>   Description of goods purchased. </summary>
        [Browsable(true)]
        [Category("ECheck"),  DefaultValue(""),  Description("Description of goods purchased.")]
        public string TransactionDesc {
              get { return obj.get_TransactionDesc(); }
              set { try { obj.set_TransactionDesc(value); } catch (CoreException e) { throw new IBizPayEcheckException(e); } }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Adds a name-value pair to the end of the controls collection of additional request fields.
        /// </summary>
        public void AddSpecialField(string name, string val) {
            // Runtime key gate shared by every public method. CheckRuntimeKey runs until it
            // returns without throwing, then rtk_pass skips it. If it throws, rtk_pass stays false
            // and the engine is not called.
            if (!rtk_pass) {
                LicenseHelper.CheckRuntimeKey(30, typeof(Echeck), rtk);
                rtk_pass = true;
            }
            try {
                // Appends to the engine's collection, which SpecialFields reads and
                // ResetSpecialFields clears.
                obj.AddSpecialField(name, val) ;
            } catch (CoreException e) {
                throw new IBizPayEcheckException(e);
            }
        }

        /// <summary>
        /// Sends an authorize request and waits for a response.
        /// </summary>
        public void Authorize() {
            if (!rtk_pass) {
                LicenseHelper.CheckRuntimeKey(30, typeof(Echeck), rtk);
                rtk_pass = true;
            }
            try {
                // Blocks until the engine has the gateway's reply. Its results are then readable
                // through Response and GetResponseVar.
                obj.Authorize() ;
            } catch (CoreException e) {
                throw new IBizPayEcheckException(e);
            }
        }

        
        /// <summary>Sets or retrieves the value of configuration settings.</summary>
        public string Config(string configurationString) {
            if (!rtk_pass) {
                LicenseHelper.CheckRuntimeKey(30, typeof(Echeck), rtk);
                rtk_pass = true;
            }
            try {
                // Returns the engine's string unchanged; the format of configurationString is
                // interpreted by the engine.
                return obj.Config(configurationString);
            } catch (CoreException e) {
                throw new IBizPayEcheckException(e);
            }
        }

        
        /// <summary>
        /// Sends a credit request to be credited to the specified transaction.
        /// </summary>
        public void Credit(string transactionId, string creditAmount) {
            if (!rtk_pass) {
                LicenseHelper.CheckRuntimeKey(30, typeof(Echeck), rtk);
                rtk_pass = true;
            }
            try {
                // Both arguments go to the engine as strings without checks here.
                obj.Credit(transactionId, creditAmount) ;
            } catch (CoreException e) {
                throw new IBizPayEcheckException(e);
            }
        }

        
        /// <summary>
        /// Retrieves the response variables from the specified response string.
        /// </summary>
        public string GetResponseVar(string name) {
            if (!rtk_pass) {
                LicenseHelper.CheckRuntimeKey(30, typeof(Echeck), rtk);
                rtk_pass = true;
            }
            try {
                // Looks up name in the engine's response data.
                return obj.GetResponseVar(name);
            } catch (CoreException e) {
                throw new IBizPayEcheckException(e);
            }
        }

        /// <summary>
        /// Interrupts the current action.
        /// </summary>
        public void Interrupt() {
            if (!rtk_pass) {
                LicenseHelper.CheckRuntimeKey(30, typeof(Echeck), rtk);
                rtk_pass = true;
            }
            try {
                // Still passes through the key gate, so on a component whose key check never
                // passed, this call also runs CheckRuntimeKey first.
                obj.Interrupt() ;
            } catch (CoreException e) {
                throw new IBizPayEcheckException(e);
            }
        }

        /// <summary>
        /// Resets the component to its initial state.
        /// </summary>
        public void Reset() {
            if (!rtk_pass) {
                LicenseHelper.CheckRuntimeKey(30, typeof(Echeck), rtk);
                rtk_pass = true;
            }
            try {
                // Returns the engine to its initial state.
                obj.Reset() ;
            } catch (CoreException e) {
                throw new IBizPayEcheckException(e);
            }
        }

        /// <summary>
        /// Resets all controls in the special fields collection.
        /// </summary>
        public void ResetSpecialFields() {
            if (!rtk_pass) {
                LicenseHelper.CheckRuntimeKey(30, typeof(Echeck), rtk);
                rtk_pass = true;
            }
            try {
                // Clears only the special-field collection, leaving other properties as set.
                obj.ResetSpecialFields() ;
            } catch (CoreException e) {
                throw new IBizPayEcheckException(e);
            }
        }
        #endregion
    
    } // Echeck

    
    /// <summary>
    /// License provider named by Echeck's LicenseProvider attribute; LicenseManager.Validate calls
    /// GetLicense during Echeck construction.
    /// </summary>
    class EcheckExtraValues : LicenseProvider {
        public override System.ComponentModel.License GetLicense(System.ComponentModel.LicenseContext context, Type type, object instance, bool allowExceptions) {
            int lic_error = 0;
            CoreLicense lob = null;
            // Without a context no license is granted; LicenseManager treats a null return as no
            // license.
            if (null == context)
            {
              return null;
            }

            // At runtime a key saved in the context is used first. It is turned into a CoreLicense
            // from its bytes in the default encoding plus a trailing NUL, and also copied into the
            // instance's RuntimeLicense so later key checks use it.
            if (context.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime)
            {
              string rt = context.GetSavedLicenseKey(type, null);
              if (rt != null)
              {
                lob = new CoreLicense(System.Text.Encoding.Default.GetBytes(rt + "\0"));
                // The cast holds for calls made by Echeck's constructor, which passes itself as
                // the instance.
                Echeck eck = (Echeck) instance;
                eck.RuntimeLicense = rt;
              }
              if (lob != null)
              {
                return lob;
              }
            }
            // This point is reached only when no saved runtime key was found, or outside runtime,
            // so lob is null here in every case.
            if (lob == null)
            {
              string s = null;
              try
              {
                // Derives a key the same way the RuntimeLicense getter does; a throw leaves s null
                // and no key is saved.
                s = LicenseHelper.GetRuntimeKey(30, type, ref lic_error);
              }
              catch (Exception)
              {
              }
              if (s != null)
              {
                // Stores the derived key in the context, so a context that keeps keys can return
                // it later through GetSavedLicenseKey.
                context.SetSavedLicenseKey(type, s);
              }
            }
            // Grants a CoreLicense built from null whether or not a key was derived, so validation
            // does not fail here. The runtime key check at the first method call still applies.
            return new CoreLicense(null);
        }
    }
    /// <summary>   Editor to display the component's About dialog in the Properties window.</summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public class AboutEcheckTypeEditor : AboutTypeEditorBase {
        /// <summary>
        /// Hands the designer context and provider to the base class, which shows the About dialog;
        /// its return value becomes the property's value.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value) {
            return base.ShowAbout(30, context, provider, value);
        }
    }
}
