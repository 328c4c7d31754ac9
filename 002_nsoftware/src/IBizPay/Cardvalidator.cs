/*
 * Wraps an ibp41kl card-data engine as a designer component. Callers set a card number and expiry,
 * or track data, then call ValidateCard and read the type, description, date-check and digit-check
 * results from the engine. Licensing at construction and the one-time per-call gate work the same
 * way as in Achconverter, with 71 as the code. Each LibraryException is rethrown as
 * IBizPayCardvalidatorException. OnError is raised through FireError, which can marshal the call
 * through InvokeThrough.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Windows.Forms;
using ComponentModel = System.ComponentModel;

using nsoftware.core;
using ibp41kl = nsoftware.core.CardDataHolder;

namespace nsoftware.IBizPay {
  /// <summary>
  /// This attribute routes LicenseManager.Validate for this type to
  /// CardvalidatorExtraValues.GetLicense.
  /// </summary>
  [ComponentModel.DefaultEvent("OnError"),
  ComponentModel.LicenseProviderAttribute(typeof(CardvalidatorExtraValues))]
  public class Cardvalidator : Component, ibp41fu {
    /// <summary>
    /// The engine holds every card value and result. Each property reads from it or writes to it
    /// directly.
    /// </summary>
    internal ibp41kl obj;
    /// <summary>
    /// Cached runtime key, handed to the gate in each public method. Null or empty means none is
    /// cached yet.
    /// </summary>
    private string rtk;
    /// <summary>
    /// License from the non-ASP.NET Validate path, released in MyDispose.
    /// </summary>
    private System.ComponentModel.License lob;
    /// <summary>
    /// The same object must be passed to both LockContext and UnlockContext.
    /// </summary>
    private static readonly object licenseManagerLock = new object();
    
    private static object GetHttpContextBase()
    {
        return HttpContext.Current; 
    }

    /// <summary>
    /// Returns HttpContext.Current, or null if reading it throws.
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

    [ComponentModel.Category("CardValidator"),
ComponentModel.DefaultValue(""),
ComponentModel.Description("Runtime license key (derived automatically from the development license)."),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content),
ComponentModel.Browsable(false)]
    public string RuntimeLicense {
      // Returns the cached key, or derives one and caches it. The result is "" when derivation
      // fails or yields null.
      get {
        if (rtk != null && rtk.Length > 0)
          return rtk;
        try {
          int dlc = 0;
          rtk = ibp41dk.a(71, typeof(Cardvalidator), ref dlc);
        } catch {}
        if (rtk == null) return "";
        return rtk;
      }
      // Null and "" leave the key unchanged. "-" is stored first and then reset to null, which
      // forces the next read to derive the key again.
      set {
        if (value != null && value.Length > 0)
          rtk = value;
        if (value == "-")
          rtk = null;
      }
    }
    public Cardvalidator() : this(null) { }
    private bool rtk_pass = false;
    /// <summary>
    /// Sets expiry month 1, year 0, and empty number and track data. These match the DefaultValue
    /// attributes, so a designer serialises nothing for an untouched component.
    /// </summary>
    public Cardvalidator(IContainer container){
      if (container != null)
          container.Add(this);
      try {
        obj = new ibp41kl(this, this);
        obj.b(1);
        obj.a(0);
        obj.b("");
        obj.a("");
      } catch (LibraryException) { }
      // If we can use its managed license provider, do.
      if (ibp41d4.a())
      {
          // With this flag set, the per-call gate never runs for this instance.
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
              // This block serialises the swap of the global license context and saves the old
              // context so it can be restored.
              lock (typeof(LicenseManager))
              {
                  LicenseContext oldContext = LicenseManager.CurrentContext;
                  try
                  {
                      LicenseManager.CurrentContext = new ibp41fb();
                      LicenseManager.LockContext(licenseManagerLock);
                      // The license is discarded and every exception is swallowed, so construction
                      // does not fail in an ASP.NET runtime.
                      LicenseManager.Validate(typeof(Cardvalidator), this);
                  }
                  catch (Exception)
                  {
                      // do nothing
                  }
                  finally
                  {
                      // Unlock before restoring, because a locked context cannot be replaced.
                      LicenseManager.UnlockContext(licenseManagerLock);
                      LicenseManager.CurrentContext = oldContext;
                  }
              }
          }
          else
          {
              // A LicenseException from the provider propagates out of the constructor.
              lob = LicenseManager.Validate(typeof(Cardvalidator), this);
          }
      }
    }
    public string Config(string configurationString) {
      // One-time gate. If ibp41dk.a throws, the flag stays false and the check repeats on the next
      // call.
      if (!rtk_pass) {
          ibp41dk.a(71, typeof(Cardvalidator), rtk);
          rtk_pass = true;
      }
      try {
        return obj.bj(configurationString);
      }catch(LibraryException ex) {
        throw new IBizPayCardvalidatorException(ex);
      }
    }
    /// <summary>
    /// Releases and nulls lob so a repeated Dispose skips it, then disposes the engine.
    /// </summary>
    private void MyDispose() {
      if (lob != null){
        lob.Dispose();
        lob = null;
      }
      obj.Dispose();
    }
    protected override void Dispose(bool disposing) {
        // The finally block makes sure base.Dispose runs even if MyDispose throws.
        try {
            MyDispose();
        }
        finally {
            base.Dispose(disposing);
        }
    }
    [ComponentModel.Editor(typeof(AboutCardvalidatorTypeEditor), typeof(System.Drawing.Design.UITypeEditor)),
ComponentModel.ParenthesizePropertyName(true),
ComponentModel.DefaultValue("E-Payment Integrator V4 - www.nsoftware.example"),
ComponentModel.Description("Information about the component. Click to visit the product web page.")]
    public string About
    {
    get {
      return "E-Payment Integrator V4 [Build 3477]";
    }
    set {}
    }
    public void Reset() {
      if (!rtk_pass) {
          ibp41dk.a(71, typeof(Cardvalidator), rtk);
          rtk_pass = true;
      }
      try {
        obj.k();
      }catch(LibraryException ex) {
        throw new IBizPayCardvalidatorException(ex);
      }
    }
    /// <summary>
    /// Runs the check on whatever card number or track data is currently set. The result properties
    /// reflect the engine's state after this call.
    /// </summary>
    public void ValidateCard() {
      if (!rtk_pass) {
          ibp41dk.a(71, typeof(Cardvalidator), rtk);
          rtk_pass = true;
      }
      try {
        obj.d();
      }catch(LibraryException ex) {
        throw new IBizPayCardvalidatorException(ex);
      }
    }
    public delegate void OnErrorHandler(object sender, CardvalidatorErrorEventArgs e);
    [ComponentModel.Description("Information about errors during data delivery.")]
    public event OnErrorHandler OnError;
    /// <summary>
    /// Marshals OnError to this control's thread when the call arrives on another thread.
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
      // The sync object lives in the engine. Unlike Achconverter, no cast is needed to reach
      // e(object).
      get {
        return (obj.dd());
      }
      set {
        (obj).e((value));
      }
    }
    /// <summary>
    /// Raises OnError with the code and description. When no handler is attached, it does nothing.
    /// </summary>
    private void FireError(int errorCode, string description) {
      if (OnError != null) {
        CardvalidatorErrorEventArgs e = new CardvalidatorErrorEventArgs();
        e._ErrorCode = errorCode; e._Description = description;
        try {
          if (invoker != null && invoker.InvokeRequired) {
            // Error events are serialised, and the loop calls SystemHelper.a(this, 10) until the
            // UI thread finishes. EndInvoke rethrows any exception from the handler.
            lock(this) {
              System.IAsyncResult ar = invoker.BeginInvoke(OnError, new object[] {this, e});
              while (!ar.IsCompleted)
                SystemHelper.a(this, 10);
              invoker.EndInvoke(ar);
            }
          } else OnError(this, e);
        } catch (Exception ex) {
		    // A handler exception becomes a LibraryException with code -1 and an "External
		    // application error: " prefix, and it is reported to the engine instead of
		    // propagating.
		    LibraryException iex = new LibraryException(ex, -1, "External application error: " + ex.Message);
		    obj.d(iex);
        }
      }
    }
    [ComponentModel.Category("CardValidator"),
ComponentModel.DefaultValue(1),
ComponentModel.Description("Expiration month of the credit card specified in CardNumber."),
ComponentModel.Browsable(true)]
    public int CardExpMonth {
      // The engine overloads are paired by argument type: b(int) sets the month, b(string) the
      // card number, a(int) the year and a(string) the track data.
      get {
        return (obj.e());
      }
      set {
        try {
          obj.b(value);
        } catch (LibraryException ex) {
          throw new IBizPayCardvalidatorException(ex);
        }
      }
    }
    [ComponentModel.Category("CardValidator"),
ComponentModel.DefaultValue(0),
ComponentModel.Description("Expiration year of the credit card specified in CardNumber."),
ComponentModel.Browsable(true)]
    public int CardExpYear {
      get {
        return (obj.a());
      }
      set {
        try {
          obj.a(value);
        } catch (LibraryException ex) {
          throw new IBizPayCardvalidatorException(ex);
        }
      }
    }
    [ComponentModel.Category("CardValidator"),
ComponentModel.DefaultValue(""),
ComponentModel.Description("Credit card number to be validated."),
ComponentModel.Browsable(true)]
    public string CardNumber {
      get {
        return (obj.h());
      }
      set {
        try {
          obj.b(value);
        } catch (LibraryException ex) {
          throw new IBizPayCardvalidatorException(ex);
        }
      }
    }
    [ComponentModel.Category("CardValidator"),
ComponentModel.DefaultValue(CardvalidatorCardTypes.vctUnknown),
ComponentModel.Description("Indicates the results of the Luhn Digit Check algorithm."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(false),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public CardvalidatorCardTypes CardType {
      get {
        // The engine's int result is cast to the enum. An unmatched value still reads back as that
        // number.
        return (CardvalidatorCardTypes) (obj.f());
      }
    }
    [ComponentModel.Category("CardValidator"),
ComponentModel.DefaultValue(""),
ComponentModel.Description("Human-readable description of the CardType"),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(true),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public string CardTypeDescription {
      get {
        return (obj.b());
      }
    }
    [ComponentModel.Category("CardValidator"),
ComponentModel.DefaultValue(false),
ComponentModel.Description("Indicates whether the card is expired or not."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(true),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public bool DateCheckPassed {
      // This result is read from the engine on each access.
      get {
        return (obj.j());
      }
    }
    [ComponentModel.Category("CardValidator"),
ComponentModel.DefaultValue(false),
ComponentModel.Description("Indicates the results of the Luhn Digit Check algorithm."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(true),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public bool DigitCheckPassed {
      get {
        return (obj.c());
      }
    }
    [ComponentModel.Category("CardValidator"),
ComponentModel.DefaultValue(""),
ComponentModel.Description("Magnetic stripe data read off the credit card."),
ComponentModel.Browsable(true)]
    public string TrackData {
      get {
        return (obj.g());
      }
      // Track data replaces nothing here on its own. Rejected input is rethrown as
      // IBizPayCardvalidatorException.
      set {
        try {
          obj.a(value);
        } catch (LibraryException ex) {
          throw new IBizPayCardvalidatorException(ex);
        }
      }
    }
    [ComponentModel.Category("CardValidator"),
ComponentModel.DefaultValue(CardvalidatorTrackTypes.ttUnknown),
ComponentModel.Description("Indicates the type of the specified TrackData."),
ComponentModel.ReadOnly(true),
ComponentModel.Browsable(false),
ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)]
    public CardvalidatorTrackTypes TrackType {
      get {
        // The track type is an int from the engine, cast to the enum without a range check.
        return (CardvalidatorTrackTypes) (obj.i());
      }
    }
  }
	
}
