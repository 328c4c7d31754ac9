using System;
using nsoftware.Sys.Internal.Private;

namespace nsoftware.Sys.Internal.Public
{
	// Last Win32 error code and its text, for the CryptoAPI callers.
	internal class ibp41v
	{
		internal static int a()
		{
			return Win32ErrorHelper.GetLastError();
		}

		internal static string a(int errorCode)
		{
			return Win32ErrorHelper.GetErrorString(errorCode);
		}

		internal static string b()
		{
			return Win32ErrorHelper.GetLastErrorString();
		}
	}

	internal class ibp41t : ibp41v
	{
	}

	// Raised when a Win32 call fails; the message is that of the last Win32 error.
	internal class ibp41g : System.ComponentModel.Win32Exception
	{
	}
}
