using System;

using nsoftware.Sys.Internal.Private;

namespace nsoftware.Sys.Internal.Public
{
	internal partial class CertificateApi
	{
		// The SSPI and CryptoAPI entry points by platform: for the SSPI calls a = schannel.dll (Windows 9x),
		// b = secur32.dll (Windows CE), c = security.dll (Windows NT); for the CryptoAPI calls the
		// coredll.dll (Windows CE) overload comes before the advapi32.dll one.
		internal class ibp41d : CryptoNativeMethods
		{
			internal static int a(ibp41a handle) { return DeleteSecurityContext2(handle); }
			internal static int b(ibp41a handle) { return DeleteSecurityContext1(handle); }
			internal static int c(ibp41a handle) { return DeleteSecurityContext(handle); }

			internal static unsafe int a(ibp41a handle, void* data, uint size, int* length) { return UnsealMessage2(handle, data, size, length); }
			internal static unsafe int b(ibp41a handle, void* data, uint size, int* length) { return UnsealMessage(handle, data, size, length); }
			internal static unsafe int c(ibp41a handle, void* data, uint size, int* length) { return DecryptMessage(handle, data, size, length); }

			internal static unsafe int a(ibp41a handle, uint parameter, void* data, uint size) { return SealMessage2(handle, parameter, data, size); }
			internal static unsafe int b(ibp41a handle, uint parameter, void* data, uint size) { return SealMessage(handle, parameter, data, size); }
			internal static unsafe int c(ibp41a handle, uint parameter, void* data, uint size) { return EncryptMessage(handle, parameter, data, size); }

			internal static int a(ibp41a handle, ref ibp41c info) { return ApplyControlToken2(handle, ref info); }
			internal static int b(ibp41a handle, ref ibp41c info) { return ApplyControlToken1(handle, ref info); }
			internal static int c(ibp41a handle, ref ibp41c info) { return ApplyControlToken(handle, ref info); }

			internal static bool a(ref nint handle, string container, string provider, uint type, uint flags) { return CryptAcquireContextCE(ref handle, container, provider, type, flags); }
			internal static bool b(ref nint handle, string container, string provider, uint type, uint flags) { return CryptAcquireContext(ref handle, container, provider, type, flags); }

			internal static bool a(nint handle, uint flags) { return CryptReleaseContextCE(handle, flags); }
			internal static bool b(nint handle, uint flags) { return CryptReleaseContext(handle, flags); }

			internal static bool a(nint handle, int kind, uint flags, ref nint result) { return CryptGenKeyCE(handle, kind, flags, ref result); }
			internal static bool b(nint handle, int kind, uint flags, ref nint result) { return CryptGenKey(handle, kind, flags, ref result); }

			internal static bool b(nint handle) { return CryptDestroyKeyCE(handle); }
			internal static bool c(nint handle) { return CryptDestroyKey(handle); }

			internal static bool a(nint handle, uint parameter, byte[] data, ref int length, uint flags) { return CryptGetKeyParamCE(handle, parameter, data, ref length, flags); }
			internal static bool b(nint handle, uint parameter, byte[] data, ref int length, uint flags) { return CryptGetKeyParam(handle, parameter, data, ref length, flags); }
			internal static bool c(nint handle, uint parameter, byte[] data, ref int length, uint flags) { return CryptGetProvParamCE(handle, parameter, data, ref length, flags); }
			internal static bool d(nint handle, uint parameter, byte[] data, ref int length, uint flags) { return CryptGetProvParam(handle, parameter, data, ref length, flags); }

			internal static bool a(nint handle, int kind, ref nint result) { return CryptGetUserKeyCE(handle, kind, ref result); }
			internal static bool b(nint handle, int kind, ref nint result) { return CryptGetUserKey(handle, kind, ref result); }

			internal static bool a(nint key, nint exchangeKey, int type, int flags, byte[] data, ref int length) { return CryptExportKeyCE(key, exchangeKey, type, flags, data, ref length); }
			internal static bool b(nint key, nint exchangeKey, int type, int flags, byte[] data, ref int length) { return CryptExportKey(key, exchangeKey, type, flags, data, ref length); }

			internal static bool a(nint handle, byte[] data, int length, nint key, uint flags, ref nint result) { return CryptImportKeyCE(handle, data, length, key, flags, ref result); }
			internal static bool b(nint handle, byte[] data, int length, nint key, uint flags, ref nint result) { return CryptImportKey(handle, data, length, key, flags, ref result); }

			internal static bool a(nint store, int flags) { return CertCloseStore(store, flags); }
			internal static nint a(int encoding, byte[] data, int length) { return CertCreateCertificateContext(encoding, data, length); }
			internal static bool a(int flags, nint location, nint argument, EnumCallback callback) { return CertEnumSystemStore(flags, location, argument, new ibp41i.l(callback)); }
			internal static void a(nint chain) { CertFreeCertificateChain(chain); }
			internal static nint a(int provider, int encoding, nint cryptProvider, int flags, string parameter) { return CertOpenStore(provider, encoding, cryptProvider, flags, parameter); }
			internal static bool a(nint context, uint type, uint flags, char[] name) { return SetCertKeyName(context, type, flags, name); }
		}
	}
}
