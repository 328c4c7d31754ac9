using System;
using System.Runtime.InteropServices;

namespace nsoftware.Sys.Internal.Public
{
	// SSPI credential or context handle (CredHandle / CtxtHandle); passed by reference to the security DLLs.
	[StructLayout(LayoutKind.Sequential)]
	internal class ibp41a
	{
		public IntPtr a; // dwLower
		public IntPtr b; // dwUpper
	}
}
