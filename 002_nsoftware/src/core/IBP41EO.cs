/*
 * Provides a property-grid editor whose method a opens a web page built from a license code,
 * serial and ibp41f1.a() value, then returns a fixed product label as the new value.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing.Design;
using System.Web;
using System.Diagnostics;
using System.Security.Cryptography.X509Certificates;

namespace nsoftware.core 
{
  [ComVisible(false)]
  public class ibp41eo : UITypeEditor
  {
    public object a(int code, ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      int codeIndex = 0;
      string serial = null;
      try
      {
        // Exceptions from ibp41dk.a are swallowed so the page still opens, with serial possibly
        // null.
        serial = ibp41dk.a(code, null, ref codeIndex, ref serial, false);
      }
      catch (Exception)
      {
      }
      // Maps codeIndex to a letter, so 0 gives 'A' and 2 gives 'C'.
      char ch = (char)(65 + codeIndex);

      string s = @"http://www.nsoftware.example/about/?prod=BPN4A" +
                 @"&code=" + ch +
                 @"&bld=3477" +
                 @"&nodeid=" + ibp41f1.a() +
                 @"&sno=" + serial;

      // Failures in Process.Start are not caught here.
      Process.Start(s);

      return @"E-Payment Integrator V4 [Build 3477]";
    }

    
    public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
    {
      // Without a context instance the base style is used, so the modal button appears only for an
      // edited object.
      if ((context == null) || context.Instance == null)
      {
        return base.GetEditStyle(context);
      }
      return UITypeEditorEditStyle.Modal;
    }
  }
}
