using System;
using nsoftware.Sys.Internal.Private;

namespace nsoftware.Sys.Internal.Public
{
	// Base of the native method sets.
	internal class ibp41e : PlatformDisposable
	{
	}

	// SSPI native calls (FreeCredentialsHandle as h).
	internal class ibp41q : SspiNative
	{
	}

	// SSPI client token exchange, under the names its callers use.
	internal class ibp41p : SspiClient
	{
		internal static void a(ref ibp41a credentials, ref ibp41a context)
		{
			ReleaseHandles(ref credentials, ref context);
		}

		internal static byte[] a(string package, string target, byte[] input, bool option, ref ibp41a credentials, ref ibp41a context)
		{
			return GetToken(package, target, input, option, ref credentials, ref context);
		}
	}

	// Schannel message and handshake calls, under the names its callers use.
	internal class ibp41k : SspiHelper
	{
		internal static int a(ref ibp41r buffer, ref ibp41a context)
		{
			return ApplyControlToken(ref buffer, ref context);
		}

		internal static int a(byte[] data, int headerLength, int trailerLength, int messageLength, ibp41a context)
		{
			return EncryptMessage(data, headerLength, trailerLength, messageLength, context);
		}

		internal static int a(ibp41a credentials, string target, uint contextReq, ref uint contextAttr, ref ulong expiry, ref ibp41a context, ref ibp41r output)
		{
			return InitializeContext(credentials, target, contextReq, ref contextAttr, ref expiry, ref context, ref output);
		}

		internal static IntPtr c(ibp41r buffer)
		{
			return BufferPointer(buffer);
		}

		internal static void b(ibp41r buffer)
		{
			FreeBuffer(buffer);
		}

		internal static byte[] a(ibp41r buffer)
		{
			return BufferToArray(buffer);
		}

		internal static int a(byte[] data, ibp41r[] buffers, uint contextReq, ibp41a credentials, bool server, int end, int offset, ref ibp41r output, ref ibp41a context, ref uint contextAttr, ref ulong expiry)
		{
			return ContinueContext(data, buffers, contextReq, credentials, server, end, offset, ref output, ref context, ref contextAttr, ref expiry);
		}

		internal static void a(byte[] data, ibp41r[] buffers, ref int position)
		{
			CopyExtraData(data, buffers, ref position);
		}

		internal static void a(byte[] data, ibp41r[] buffers, ref int plainLength, ref int bufferLength)
		{
			CopyDecryptedData(data, buffers, ref plainLength, ref bufferLength);
		}

		internal static int a(ibp41a context, ref ibp41b info)
		{
			return QueryConnectionInfo(context, ref info);
		}

		internal static int a(ibp41a context, ref ibp41s sizes)
		{
			return QueryStreamSizes(context, ref sizes);
		}

		internal static int a(ibp41a context, ref IntPtr certificate)
		{
			return QueryRemoteCertificate(context, ref certificate);
		}

		internal static bool a(string serverName, IntPtr chain, uint authType, int flags, ref Public.ibp41d status)
		{
			return VerifyChainPolicy(serverName, chain, authType, flags, ref status);
		}

		internal static int a(ibp41r[] buffers, ibp41a context, byte[] data, int offset, int end)
		{
			return DecryptMessage(buffers, context, data, offset, end);
		}
	}
}
