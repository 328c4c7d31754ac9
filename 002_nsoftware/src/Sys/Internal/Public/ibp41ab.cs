using System;
using System.Runtime.InteropServices;
using nsoftware.Sys.Internal.Private;
using nsoftware.Sys.Internal.Signatures;

namespace nsoftware.Sys.Internal.Public
{
	// Certificate chains (CERT_CHAIN_CONTEXT): building one and walking its simple chains and elements.
	// A chain position is the address of a slot in rgpChain, an element position that of a slot in rgpElement.
	internal class ibp41ab
	{
		// Builds the chain of the certificate context; the caller frees it with CertFreeCertificateChain.
		internal static unsafe IntPtr a(IntPtr context, int flags)
		{
			CertChainParameters parameters = new CertChainParameters();
			parameters.Size = sizeof(CertChainParameters);
			ibp41x* certificate = (ibp41x*)context;
			Private.ibp41g* chain = null;
			if (CryptoNativeMethods.CertGetCertificateChain(IntPtr.Zero, certificate, IntPtr.Zero, certificate->Context, &parameters, flags, IntPtr.Zero, ref chain) == 0)
			{
				throw new ibp41f("Cannot build the certificate chain: " + ibp41v.b());
			}
			return (IntPtr)chain;
		}

		internal static IntPtr i(IntPtr context)
		{
			return a(context, 0);
		}

		internal static unsafe ibp41y a(IntPtr chain)
		{
			return ((Private.ibp41g*)chain)->TrustStatus;
		}

		internal static unsafe int g(IntPtr chain)
		{
			return ((Private.ibp41g*)chain)->ChainCount;
		}

		internal static unsafe IntPtr h(IntPtr chain)
		{
			return ((Private.ibp41g*)chain)->Chains;
		}

		internal static IntPtr f(IntPtr group)
		{
			return (IntPtr)((long)group + IntPtr.Size);
		}

		internal static unsafe int d(IntPtr group)
		{
			return (*(CertSimpleChain**)group)->ElementCount;
		}

		internal static unsafe IntPtr e(IntPtr group)
		{
			return (*(CertSimpleChain**)group)->Elements;
		}

		internal static unsafe IntPtr c(IntPtr item)
		{
			return (IntPtr)(*(NativeKeyParams**)item)->Option; // CERT_CHAIN_ELEMENT.pCertContext
		}

		internal static IntPtr b(IntPtr item)
		{
			return (IntPtr)((long)item + IntPtr.Size);
		}
	}
}
