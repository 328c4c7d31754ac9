using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace nsoftware.core
{
  [ComVisible(false)]
  public class AboutTypeEditorBase : ibp41eo
  {
    protected object ShowAbout(int code, ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      return a(code, context, provider, value);
    }
  }
}
