/*
 * Steps an IntPtr forward by one ibp41a or one ibp41r, using pointer arithmetic on the element
 * size.
 */
namespace nsoftware.Sys.Internal.Private { 
using System;
using nsoftware.Sys.Internal.Public;

internal class SspiPointer {
  internal static IntPtr NextHandle(IntPtr handle) { unsafe { ibp41a* ret = (ibp41a*)handle; ret++; return((IntPtr)ret); } }
  internal static IntPtr NextBuffer(IntPtr buffer) { unsafe { ibp41r* ret = (ibp41r*)buffer; ret++; return((IntPtr)ret); } }
}
}
