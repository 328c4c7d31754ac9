using System;
using System.Runtime.InteropServices;

namespace nsoftware.Sys.Internal.Private
{
	// CERT_CHAIN_CONTEXT
	[StructLayout(LayoutKind.Sequential)]
	internal struct ibp41g
	{
		public int Size;
		public Public.ibp41y TrustStatus;
		public int ChainCount;          // cChain
		public IntPtr Chains;           // PCERT_SIMPLE_CHAIN*
		public int LowerQualityChainCount;
		public IntPtr LowerQualityChains;
		public int HasRevocationFreshnessTime;
		public int RevocationFreshnessTime;
	}

	// Win32 error text for the SSPI helpers.
	internal class ibp41m
	{
		internal static void b()
		{
			Win32ErrorHelper.ResetLastError();
		}

		internal static string a()
		{
			return Win32ErrorHelper.GetLastErrorString();
		}

		internal static string a(int errorCode)
		{
			return Win32ErrorHelper.GetErrorString(errorCode);
		}
	}
}
