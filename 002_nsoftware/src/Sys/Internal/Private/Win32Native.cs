/*
 * Gives the rest of the code memory copying, time formatting and error text that work on both
 * Win32NT and WinCE. At each call, it chooses between kernel32.dll imports for Win32NT and
 * coredll.dll imports for WinCE. The switch on Environment.OSVersion.Platform runs on every call,
 * and any other platform gets a SystemException naming the OS version. FormatFileTime chains two
 * conversions, and GetLastErrorMessage chains GetLastError, FormatMessage and LocalFree.
 */
namespace nsoftware.Sys.Internal.Private { 
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using nsoftware.Sys.Internal.Public;

[EditorBrowsable(EditorBrowsableState.Never)]
internal class Win32Native {
  // Operating system compatibility layer
  [DllImport("kernel32.dll", EntryPoint="RtlMoveMemory")]
  private static extern unsafe int RtlMoveMemory(byte* destination, byte* source, int length);

  /// <summary>
  /// Each function has a kernel32.dll and a coredll.dll import under different managed names. An
  /// import whose DLL is absent fails only if it is actually called, so declaring both causes no
  /// error on either platform.
  /// </summary>
  [DllImport("kernel32.dll", EntryPoint="FileTimeToLocalFileTime")]
  private static extern unsafe bool FileTimeToLocalFileTimeNt(Public.ibp41n* fileTime, Public.ibp41n* localFileTime);
  [DllImport("coredll.dll", EntryPoint="FileTimeToLocalFileTime")]
  private static extern unsafe bool FileTimeToLocalFileTimeCe(Public.ibp41n* fileTime, Public.ibp41n* localFileTime);

  [DllImport("kernel32.dll", EntryPoint="FileTimeToSystemTime")]
  private static extern unsafe bool FileTimeToSystemTimeNt(Public.ibp41n* fileTime, Public.ibp41z* systemTime);
  [DllImport("coredll.dll", EntryPoint="FileTimeToSystemTime")]
  private static extern unsafe bool FileTimeToSystemTimeCe(Public.ibp41n* fileTime, Public.ibp41z* systemTime);

  [DllImport("kernel32.dll", EntryPoint="GetLastError")]
  private static extern int GetLastErrorNt();
  [DllImport("coredll.dll", EntryPoint="GetLastError")]
  private static extern int GetLastErrorCe();

  [DllImport("kernel32.dll", EntryPoint="FormatMessage", CharSet=CharSet.Auto)]
  private static extern int FormatMessageNt(int flags, IntPtr source, int messageId, int languageId, ref string buffer, int size, IntPtr arguments);
  [DllImport("coredll.dll", EntryPoint="FormatMessage", CharSet=CharSet.Auto)]
  private static extern int FormatMessageCe(int flags, IntPtr source, int messageId, int languageId, ref string buffer, int size, IntPtr arguments);
  [DllImport("kernel32.dll", EntryPoint="FormatMessage", CharSet=CharSet.Auto)]
  private static extern int FormatMessageNt(int flags, IntPtr source, int messageId, int languageId, ref IntPtr buffer, int size, IntPtr arguments);
  [DllImport("coredll.dll", EntryPoint="FormatMessage", CharSet=CharSet.Auto)]
  private static extern int FormatMessageCe(int flags, IntPtr source, int messageId, int languageId, ref IntPtr buffer, int size, IntPtr arguments);

  [DllImport("kernel32.dll", EntryPoint="LocalFree")]
  private static extern IntPtr LocalFreeNt(IntPtr mem);
  [DllImport("coredll.dll", EntryPoint="LocalFree")]
  private static extern IntPtr LocalFreeCe(IntPtr mem);

  internal static unsafe string FormatFileTime(Public.ibp41n fileTime, string format) {
    Public.ibp41z st;
    Public.ibp41n ft;

    // Either conversion failing yields an empty string rather than an exception; the
    // unsupported-platform case still throws.
    if (!FileTimeToLocalFileTime(&fileTime, &ft)) return "";
  
    if (!FileTimeToSystemTime(&ft, &st)) return "";

    // st.b indexes MonthNames, so with st.b of 3 the format's {1} becomes Mar; the other five
    // arguments are passed as raw numbers.
    return String.Format(format,
                       st.d, MonthNames[(int)st.b], st.a,
                       st.e, st.f, st.g);
  }

  /// <summary>
  /// On Win32NT the copy goes through RtlMoveMemory, which allows the two ranges to overlap; on
  /// WinCE a forward byte loop copies length bytes and returns 0.
  /// </summary>
  internal static unsafe int CopyMemory(byte* destination, byte* source, int length) {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.Win32NT:
      return RtlMoveMemory(destination, source, length);
      case PlatformID.WinCE: {
        for (int i = 0; i < length; i++)
          destination[i] = source[i];
        return 0;
      }
    }
    string msg = String.Format("RtlMoveMemory not supported on current operating system ({0}).", 
     Environment.OSVersion.ToString());
    throw new SystemException(msg);
  }

  internal static unsafe bool FileTimeToLocalFileTime(Public.ibp41n* fileTime, Public.ibp41n* localFileTime) {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.Win32NT: {
        return FileTimeToLocalFileTimeNt(fileTime, localFileTime);
      }
      case PlatformID.WinCE: {
        return FileTimeToLocalFileTimeCe(fileTime, localFileTime);
      }
    }
    string msg = String.Format("FileTimeToLocalFileTime not supported on current operating system ({0}).",
     Environment.OSVersion.ToString());
    throw new SystemException(msg);
  }

  internal static unsafe bool FileTimeToSystemTime(Public.ibp41n* fileTime, Public.ibp41z* systemTime) {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.Win32NT: {
        return FileTimeToSystemTimeNt(fileTime, systemTime);
      }
      case PlatformID.WinCE: {
        return FileTimeToSystemTimeCe(fileTime, systemTime);
      }
    }
    string msg = String.Format("FileTimeToSystemTime not supported on current operating system ({0}).",
     Environment.OSVersion.ToString());
    throw new SystemException(msg);
  }

  internal static int GetLastError() {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.Win32NT: {
        return GetLastErrorNt();
      }
      case PlatformID.WinCE: {
        return GetLastErrorCe();
      }
    }
    string msg = String.Format("GetLastError not supported on current operating system ({0}).",
     Environment.OSVersion.ToString());
    throw new SystemException(msg);
  }

  private static int FormatMessage(int flags, IntPtr source, int messageId, int languageId,
   ref string buffer, int size, IntPtr arguments) {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.Win32NT: {
        return FormatMessageNt(flags, source, messageId, languageId, ref buffer, size, arguments);
      }
      case PlatformID.WinCE: {
        return FormatMessageCe(flags, source, messageId, languageId, ref buffer, size, arguments);
      }
    }
    string msg = String.Format("FormatMessage not supported on current operating system ({0}).", 
     Environment.OSVersion.ToString());
    throw new SystemException(msg);
  }

  internal static string GetLastErrorMessage() {
    // With the allocate-buffer flag, the system allocates the text and stores its address in
    // buffer. That is why the IntPtr overloads are used and why the memory is passed to LocalFree
    // afterwards.
    int flags = 0x1000 | 0x0200 | 0x0100; // from system, ignore inserts, allocate buffer
    int error = Win32Native.GetLastError();
    // Unlike the switch methods, any platform other than WinCE takes the kernel32.dll path here,
    // though GetLastError above has already thrown on unsupported platforms.
    bool ce = Environment.OSVersion.Platform == PlatformID.WinCE;
    IntPtr buffer = IntPtr.Zero;
    int count = ce ? FormatMessageCe(flags, IntPtr.Zero, error, 0, ref buffer, 0, IntPtr.Zero)
                   : FormatMessageNt(flags, IntPtr.Zero, error, 0, ref buffer, 0, IntPtr.Zero);
    // A zero pointer means no text was produced, so an empty string is returned.
    if (buffer == IntPtr.Zero) return "";
    // count is taken as the number of UTF-16 characters to read.
    string result = Marshal.PtrToStringUni(buffer, count);
    if (ce) LocalFreeCe(buffer); else LocalFreeNt(buffer);
    return result;
  }
  /// <summary>
  /// Index 0 is empty so that a month value of 1 to 12 maps straight to Jan to Dec.
  /// </summary>
  private static string[] MonthNames = {"", "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul",
    "Aug", "Sep", "Oct", "Nov", "Dec"};
}
}
