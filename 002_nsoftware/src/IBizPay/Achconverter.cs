/*
 * Wraps an internal ibp41ey engine in a designer-visible Component and exposes its conversion
 * between ACH data and XML through properties and methods that forward to that engine.
 * Construction creates the engine, clears its input and output settings and runs license
 * validation, taking a guarded path when an ASP.NET request context is present. Every public
 * method first runs a one-time runtime-license check, then forwards to obj and rethrows
 * LibraryException as IBizPayAchconverterException. A caller sets an input and an output, calls
 * ConvertACH or ConvertXML, then reads OutputString and the file totals. Errors reported back
 * through IMessageHandler are raised as OnError, optionally on the thread of the InvokeThrough
 * control.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Web;
using System.Windows.Forms;
using ComponentModel = System.ComponentModel;

using nsoftware.core;

namespace nsoftware.IBizPay {
  [ComponentModel.LicenseProviderAttribute(typeof(AchconverterExtraValues))]
  [ComponentModel.DefaultEvent("OnError")]
  public class Achconverter : Component, IMessageHandler {
    /// <summary>
    /// Engine that does all the work; every property and method here reads from or forwards to it.
    /// </summary>
    internal ibp41ey obj;
    /// <summary>
    /// Cached runtime key; null or empty means it is computed again on the next RuntimeLicense
    /// read.
    /// </summary>
    private string rtk;
    /// <summary>
    /// License returned by LicenseManager.Validate on the normal path; it stays null on the ASP.NET
    /// path and is disposed in MyDispose.
    /// </summary>
    private System.ComponentModel.License lob;
    /// <summary>
    /// Private token passed to LockContext and UnlockContext, so only this class can unlock the
    /// context it locked.
    /// </summary>
    private static readonly object licenseManagerLock = new object();
    
    private static object GetHttpContextBase()
    {
        return HttpContext.Current; 
    }

    /// <summary>
    /// Any exception thrown while reading HttpContext.Current, for example when System.Web cannot
    /// be used in the host, becomes null, so the caller treats it as "not in ASP.NET".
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

    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue(""),
ComponentModel.Description("Runtime license key (derived automatically from the development license)."),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content),
ComponentModel.Browsable(false)]
    public string RuntimeLicense {
      get {
        // A non-empty cached key is returned without calling ibp41dk.a again.
        if (rtk != null && rtk.Length > 0)
          return rtk;
        // Any failure is swallowed and leaves rtk as it was, so a failed lookup makes the getter
        // return "" rather than throw; dlc is passed by reference and its result is discarded.
        try {
          int dlc = 0;
          rtk = ibp41dk.a(73, typeof(Achconverter), ref dlc);
        } catch {}
        if (rtk == null) return "";
        return rtk;
      }
      set {
        // Null and empty assignments are ignored, so they cannot clear an existing key.
        if (value != null && value.Length > 0)
          rtk = value;
        // Setting "-" first stores "-" (length 1 passes the check above), then this line replaces
        // it with null, so the next get recomputes the key.
        if (value == "-")
          rtk = null;
      }
    }
    public Achconverter() : this(null) { }
    /// <summary>
    /// When true, the public methods skip the ibp41dk.a check. It is set here only if ibp41d4.a()
    /// succeeds, or after the first check call returns without throwing.
    /// </summary>
    private bool rtk_pass = false;
    public Achconverter(IContainer container){
      // Adding to the container lets the container dispose this component with its other members.
      if (container != null)
          container.Add(this);
      try {
        obj = new ibp41ey(this, this);
        // These are the same calls the InputFile, InputString, OutputFile and VerifyMode setters
        // make, so a new instance starts with empty input and output settings; a LibraryException
        // from them is swallowed and does not stop construction.
        obj.c("");
        obj.f("");
        obj.b("");
        obj.c(0);
      } catch (LibraryException) { }
      // If we can use its managed license provider, do.
      if (ibp41d4.a())
      {
          rtk_pass = true;
      }
      else
      {
          // If HttpContext.Current is set, we are in an ASP.NET context, and Validate from 
          // a user thread will hang due to a lock that's held by Microsoft's CLR.
          // Use a workaround to grab a license that allows the provider to at least figure 
          // out if we're in design-time or not, and throw LibraryException if needed.
          if (GetHttpContext() != null && LicenseManager.CurrentContext.UsageMode == LicenseUsageMode.Runtime)
          {
              // Locking on the LicenseManager type serializes this context swap with any other
              // code that locks the same type.
              lock (typeof(LicenseManager))
              {
                  LicenseContext oldContext = LicenseManager.CurrentContext;
                  try
                  {
                      // The temporary context is locked for the duration of Validate so that no
                      // other code can replace it midway; any exception, including
                      // LicenseException, is discarded and the returned license is not kept.
                      LicenseManager.CurrentContext = new ibp41fb();
                      LicenseManager.LockContext(licenseManagerLock);
                      LicenseManager.Validate(typeof(Achconverter), this);
                  }
                  catch (Exception)
                  {
                      // do nothing
                  }
                  finally
                  {
                      // Unlocking must come before restoring: LicenseManager refuses to set
                      // CurrentContext while the context is locked.
                      LicenseManager.UnlockContext(licenseManagerLock);
                      LicenseManager.CurrentContext = oldContext;
                  }
              }
          }
          else
          {
              // Used at design time and outside ASP.NET; LicenseManager.Validate throws
              // LicenseException when no valid license is granted, so the constructor fails.
              lob = LicenseManager.Validate(typeof(Achconverter), this);
          }
      }
    }
    public string Config(string configurationString) {
      // The check call sits outside the try block, so if it throws, that exception reaches the
      // caller unwrapped and rtk_pass stays false, so the next call repeats the check.
      if (!rtk_pass) {
          ibp41dk.a(73, typeof(Achconverter), rtk);
          rtk_pass = true;
      }
      try {
        return obj.bj(configurationString);
      }catch(LibraryException ex) {
        throw new IBizPayAchconverterException(ex);
      }
    }
    /// <summary>
    /// lob is nulled after disposal so a second Dispose does not dispose the license again.
    /// </summary>
    private void MyDispose() {
      if (lob != null){
        lob.Dispose();
        lob = null;
      }
      obj.Dispose();
    }
    /// <summary>
    /// The try/finally makes base.Dispose run even when MyDispose throws; the disposing flag does
    /// not change what is released.
    /// </summary>
    protected override void Dispose(bool disposing) {
        try {
            MyDispose();
        }
        finally {
            base.Dispose(disposing);
        }
    }
    [ComponentModel.Editor(typeof(AboutAchconverterTypeEditor), typeof(System.Drawing.Design.UITypeEditor)),
ComponentModel.ParenthesizePropertyName(true),
ComponentModel.DefaultValue("E-Payment Integrator V4 - www.nsoftware.example"),
ComponentModel.Description("Information about the component. Click to visit the product web page.")]
    public string About
    {
    // Fixed text shown in the designer; the empty setter lets the designer treat the property as
    // writable without storing anything.
    get {
      return "E-Payment Integrator V4 [Build 3477]";
    }
    set {}
    }
    /// <summary>
    /// ConvertACH, ConvertXML and Reset share the same pattern: one-time license check, then a
    /// single engine call with LibraryException wrapped.
    /// </summary>
    public void ConvertACH() {
      if (!rtk_pass) {
          ibp41dk.a(73, typeof(Achconverter), rtk);
          rtk_pass = true;
      }
      try {
        obj.m();
      }catch(LibraryException ex) {
        throw new IBizPayAchconverterException(ex);
      }
    }
    public void ConvertXML() {
      if (!rtk_pass) {
          ibp41dk.a(73, typeof(Achconverter), rtk);
          rtk_pass = true;
      }
      try {
        obj.u();
      }catch(LibraryException ex) {
        throw new IBizPayAchconverterException(ex);
      }
    }
    public void Reset() {
      if (!rtk_pass) {
          ibp41dk.a(73, typeof(Achconverter), rtk);
          rtk_pass = true;
      }
      try {
        obj.x();
      }catch(LibraryException ex) {
        throw new IBizPayAchconverterException(ex);
      }
    }
    /// <summary>
    /// SetInputStream and SetOutputStream forward a caller-owned Stream to the engine.
    /// </summary>
    public void SetInputStream(Stream inputStream) {
      if (!rtk_pass) {
          ibp41dk.a(73, typeof(Achconverter), rtk);
          rtk_pass = true;
      }
      try {
        obj.a(inputStream);
      }catch(LibraryException ex) {
        throw new IBizPayAchconverterException(ex);
      }
    }
    public void SetOutputStream(Stream outputStream) {
      if (!rtk_pass) {
          ibp41dk.a(73, typeof(Achconverter), rtk);
          rtk_pass = true;
      }
      try {
        obj.b(outputStream);
      }catch(LibraryException ex) {
        throw new IBizPayAchconverterException(ex);
      }
    }
    public delegate void OnErrorHandler(object sender, AchconverterErrorEventArgs e);
    [ComponentModel.Description("Information about errors during data delivery.")]
    public event OnErrorHandler OnError;
    /// <summary>
    /// Null, or a control whose InvokeRequired is false, means OnError is raised directly on the
    /// thread reporting the error.
    /// </summary>
    private Control invoker;
    [ComponentModel.Browsable(true),
    ComponentModel.DefaultValue(null),
    ComponentModel.Description("If set to a valid Control, all event calls are synchronized through it.")]
    public Control InvokeThrough {
      get { return invoker; }
      set { invoker = value; }
    }
    [ComponentModel.Browsable(false),
    ComponentModel.Description("Gets or sets an object that can be used to synchronize access to this component."),
    ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public object SyncRoot {
      // The setter casts obj to ibp41d4, so it relies on the engine being of that type.
      get {
        return (obj.dd());
      }
      set {
        ((ibp41d4)obj).e((value));
      }
    }
    /// <summary>
    /// Reached through the IMessageHandler interface, the handler role this instance takes when the
    /// constructor passes it to ibp41ey. With no OnError subscribers, the error is dropped here.
    /// </summary>
    void IMessageHandler.ad(int errorCode, string description) {
	      if (OnError != null) {
              AchconverterErrorEventArgs e = new AchconverterErrorEventArgs();
              e._ErrorCode = errorCode; e._Description = description;
		      
          try {
            if (invoker != null && invoker.InvokeRequired) {
              // Locking this serializes marshalled raises from several worker threads on the same
              // instance.
              lock(this) {
                // BeginInvoke queues the handler on the control's thread; the loop polls
                // IsCompleted and calls SystemHelper.a between checks, and EndInvoke then rethrows
                // any exception the handler threw.
                System.IAsyncResult ar = invoker.BeginInvoke(OnError, new object[] {this, e});
                while (!ar.IsCompleted)
                  SystemHelper.a(this, 10);
                invoker.EndInvoke(ar);
              }
            } else OnError(this, e);
          } catch (Exception ex) {
		        // An exception thrown by a subscriber is wrapped with code -1 and handed back to
		        // the engine; a handler throwing "boom" is reported as "External application
		        // error: boom".
		        LibraryException iex = new LibraryException(ex, -1, "External application error: " + ex.Message);
		        obj.d(iex);
          }
		  }
    }
    /// <summary>
    /// The read-only result properties forward straight to the engine without the license check or
    /// LibraryException wrapping that the methods and setters use.
    /// </summary>
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue(0l),
ComponentModel.Description("Total number of batches contained in the file."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(true),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public long FileBatchCount {
      get {
        return (obj.q());
      }
    }
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue(0l),
ComponentModel.Description("Total number of blocks in a file."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(true),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public long FileBlockCount {
      get {
        return (obj.e());
      }
    }
    /// <summary>
    /// FileCreditTotal, FileDebitTotal and FileEntryHash are returned as strings exactly as the
    /// engine gives them, with no numeric parsing here.
    /// </summary>
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue("0"),
ComponentModel.Description("Total amount credited to the merchant's bank account."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(true),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public string FileCreditTotal {
      get {
        return (obj.l());
      }
    }
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue("0"),
ComponentModel.Description("Total amount debited from the merchant's bank account."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(true),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public string FileDebitTotal {
      get {
        return (obj.f());
      }
    }
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue(0),
ComponentModel.Description("Total number of entries in a file."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(true),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public int FileEntryCount {
      get {
        return (obj.t());
      }
    }
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue("0"),
ComponentModel.Description("Hash of the routing numbers from each detail record in the file."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(true),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public string FileEntryHash {
      get {
        return (obj.r());
      }
    }
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue(""),
ComponentModel.Description("Specifies the file to read data from when calling ConvertXML or ConvertACH."),
ComponentModel.Browsable(true)]
    public string InputFile {
      get {
        return (obj.n());
      }
      set {
        // Only the input, output and VerifyMode setters wrap LibraryException; their getters
        // forward directly.
        try {
          obj.c(value);
        } catch (LibraryException ex) {
          throw new IBizPayAchconverterException(ex);
        }
      }
    }
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue(""),
ComponentModel.Description("Data in memory to read from when calling ConvertXML or ConvertACH."),
ComponentModel.Browsable(true)]
    public string InputString {
      get {
        return (obj.h());
      }
      set {
        try {
          obj.f(value);
        } catch (LibraryException ex) {
          throw new IBizPayAchconverterException(ex);
        }
      }
    }
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue(""),
ComponentModel.Description("Specifies the file data is written to when calling ConvertXML or ConvertACH."),
ComponentModel.Browsable(true)]
    public string OutputFile {
      get {
        return (obj.g());
      }
      set {
        try {
          obj.b(value);
        } catch (LibraryException ex) {
          throw new IBizPayAchconverterException(ex);
        }
      }
    }
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue(""),
ComponentModel.Description("Contains the results from ConvertXML or ConvertACH."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(true),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public string OutputString {
      get {
        return (obj.p());
      }
    }
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue(""),
ComponentModel.Description("Returns the XSD Schema used to create XML from ACH files."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(false),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public string Schema {
      get {
        return (obj.o());
      }
    }
    [ComponentModel.Category("ACHConverter"),
ComponentModel.DefaultValue(AchconverterVerifyModes.vmValidateTotals),
ComponentModel.Description("Determines how the totals in the Batch and File control records are validated."),
ComponentModel.Browsable(true)]
    public AchconverterVerifyModes VerifyMode {
      get {
        // The engine's int is cast without a range check, so a value outside
        // AchconverterVerifyModes comes back as an undefined enum value.
        return (AchconverterVerifyModes) (obj.k());
      }
      set {
        try {
          obj.c((int) value);
        } catch (LibraryException ex) {
          throw new IBizPayAchconverterException(ex);
        }
      }
    }
  }
}
