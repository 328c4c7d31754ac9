using System;

namespace nsoftware.Sys.Internal.Public
{
	// CryptoAPI (crypt32, advapi32) and SSPI message calls, under the names their callers use.
	internal class ibp41i : CertificateApi
	{
		// PFN_CERT_ENUM_SYSTEM_STORE
		public delegate bool l(IntPtr systemStore, uint flags, IntPtr storeInfo, IntPtr reserved, IntPtr argument);

		internal static IntPtr a(int encoding, byte[] data, int length)
		{
			return CreateCertificateContext(encoding, data, length);
		}

		internal static IntPtr a(int provider, int encoding, IntPtr cryptProvider, int flags, string parameter)
		{
			return OpenStore(provider, encoding, cryptProvider, flags, parameter);
		}

		internal static bool a(int flags, IntPtr location, IntPtr argument, l callback)
		{
			return EnumStores(flags, location, argument, new EnumCallback(callback));
		}

		internal static IntPtr a(IntPtr store, int encoding, int flags, int type, IntPtr parameter, IntPtr previous)
		{
			return FindCertificateInStore(store, encoding, flags, type, parameter, previous);
		}

		internal static bool a(IntPtr context, int property, IntPtr data, ref int length)
		{
			return GetCertificateContextProperty(context, property, data, ref length);
		}

		internal static bool a(IntPtr context, int flags, ref IntPtr provider, ref int keySpec, ref bool callerFree)
		{
			return AcquireCertificatePrivateKey(context, flags, ref provider, ref keySpec, ref callerFree);
		}

		internal static bool a(IntPtr context, uint providerType, uint flags, char[] container)
		{
			return ReadName(context, providerType, flags, container);
		}

		internal static bool a(IntPtr store, int flags)
		{
			return CloseStore(store, flags);
		}

		internal static bool a(IntPtr store, IntPtr context, int disposition)
		{
			return AddCertificateContextToStore(store, context, disposition);
		}

		internal static bool a(IntPtr store, ref ibp41h blob, string password, int flags)
		{
			return ExportCertStore(store, ref blob, password, (uint)flags);
		}

		internal static int a(IntPtr context)
		{
			return FreeCertificateContext(context);
		}

		internal static void b(IntPtr chain)
		{
			ReleaseHandle(chain);
		}

		internal static IntPtr c(IntPtr context)
		{
			return DuplicateCertificateContext(context);
		}

		internal static int amp(ibp41a context)
		{
			return handleFunction(context);
		}

		internal static unsafe int amq(ibp41a context, ibp41c* message, uint sequence, int* quality)
		{
			return handleReadFunction(context, message, sequence, quality);
		}

		internal static unsafe int amr(ibp41a context, uint quality, ibp41c* message, uint sequence)
		{
			return handleWriteFunction(context, quality, message, sequence);
		}

		internal static int ams(ibp41a context, ref ibp41c input)
		{
			return handleInfoFunction(context, ref input);
		}

		internal static bool amt(ref IntPtr provider, string container, string providerName, uint type, uint flags)
		{
			return openFunction(ref provider, container, providerName, type, flags);
		}

		internal static bool amu(IntPtr provider, uint flags)
		{
			return releaseFunction(provider, flags);
		}

		internal static bool amw(IntPtr key)
		{
			return closeFunction(key);
		}

		internal static bool amz(IntPtr provider, int keySpec, ref IntPtr key)
		{
			return lookupFunction(provider, keySpec, ref key);
		}

		internal static bool ana(IntPtr key, IntPtr exchangeKey, int type, int flags, byte[] data, ref int length)
		{
			return exportFunction(key, exchangeKey, type, flags, data, ref length);
		}

		internal static bool anb(IntPtr provider, byte[] data, int length, IntPtr key, uint flags, ref IntPtr result)
		{
			return importFunction(provider, data, length, key, flags, ref result);
		}
	}
}
