using System;

using nsoftware.Sys.Internal.Private;

namespace nsoftware.Sys.Internal.Public
{
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	internal partial class CertificateApi
	{
		public delegate bool ReleaseFunction(nint handle, uint flags);
		public delegate bool ImportFunction(nint handle, byte[] data, int length, nint key, uint flags, ref nint result);
		public delegate bool LookupFunction(nint handle, int kind, ref nint result);
		public delegate int HandleFunction(ibp41a handle);
		public unsafe delegate int HandleReadFunction(ibp41a handle, void* data, uint size, int* length);
		public delegate bool AlternateQueryFunction(nint handle, uint parameter, byte[] data, ref int length, uint flags);
		public delegate bool CreateFunction(nint handle, int kind, uint flags, ref nint result);
		public unsafe delegate int HandleWriteFunction(ibp41a handle, uint parameter, void* data, uint size);
		public delegate bool QueryFunction(nint handle, uint parameter, byte[] data, ref int length, uint flags);
		public delegate bool OpenFunction(ref nint handle, string container, string provider, uint type, uint flags);
		public delegate bool CloseFunction(nint handle);
		public delegate bool EnumCallback(nint item, uint flags, nint info, nint reserved, nint argument);
		public delegate bool ExportFunction(nint key, nint exchangeKey, int type, int flags, byte[] data, ref int length);
		public delegate int HandleInfoFunction(ibp41a handle, ref ibp41c info);
		
		public static CertificateApi.HandleFunction handleFunction;
		public static CertificateApi.HandleReadFunction handleReadFunction;
		public static CertificateApi.HandleWriteFunction handleWriteFunction;
		public static CertificateApi.HandleInfoFunction handleInfoFunction;
		public static CertificateApi.OpenFunction openFunction;
		public static CertificateApi.ReleaseFunction releaseFunction;
		public static CertificateApi.CreateFunction createFunction;
		public static CertificateApi.CloseFunction closeFunction;
		public static CertificateApi.QueryFunction queryFunction;
		public static CertificateApi.AlternateQueryFunction alternateQueryFunction;
		public static CertificateApi.LookupFunction lookupFunction;
		public static CertificateApi.ExportFunction exportFunction;
		public static CertificateApi.ImportFunction importFunction;
		
		static unsafe CertificateApi()
		{
			handleFunction = null;
			handleReadFunction = null;
			handleWriteFunction = null;
			handleInfoFunction = null;
			openFunction = null;
			releaseFunction = null;
			createFunction = null;
			closeFunction = null;
			queryFunction = null;
			alternateQueryFunction = null;
			lookupFunction = null;
			exportFunction = null;
			importFunction = null;
			switch(System.Environment.OSVersion.Platform)
			{
				case System.PlatformID.WinCE: 
					handleFunction = new CertificateApi.HandleFunction(ibp41d.b);
					handleReadFunction = new CertificateApi.HandleReadFunction(ibp41d.b);
					handleWriteFunction = new CertificateApi.HandleWriteFunction(ibp41d.b);
					handleInfoFunction = new CertificateApi.HandleInfoFunction(ibp41d.b);
					break;
				
				case System.PlatformID.Win32Windows: 
					handleFunction = new CertificateApi.HandleFunction(ibp41d.a);
					handleReadFunction = new CertificateApi.HandleReadFunction(ibp41d.a);
					handleWriteFunction = new CertificateApi.HandleWriteFunction(ibp41d.a);
					handleInfoFunction = new CertificateApi.HandleInfoFunction(ibp41d.a);
					break;
				
				case System.PlatformID.Win32NT: 
				default: 
					handleFunction = new CertificateApi.HandleFunction(ibp41d.c);
					handleReadFunction = new CertificateApi.HandleReadFunction(ibp41d.c);
					handleWriteFunction = new CertificateApi.HandleWriteFunction(ibp41d.c);
					handleInfoFunction = new CertificateApi.HandleInfoFunction(ibp41d.c);
					break;
				
			}
			System.PlatformID platform = System.Environment.OSVersion.Platform;
			if (platform == System.PlatformID.WinCE)
			{
				openFunction = new CertificateApi.OpenFunction(ibp41d.a);
				releaseFunction = new CertificateApi.ReleaseFunction(ibp41d.a);
				createFunction = new CertificateApi.CreateFunction(ibp41d.a);
				closeFunction = new CertificateApi.CloseFunction(ibp41d.b);
				queryFunction = new CertificateApi.QueryFunction(ibp41d.c);
				alternateQueryFunction = new CertificateApi.AlternateQueryFunction(ibp41d.a);
				lookupFunction = new CertificateApi.LookupFunction(ibp41d.a);
				exportFunction = new CertificateApi.ExportFunction(ibp41d.a);
				importFunction = new CertificateApi.ImportFunction(ibp41d.a);
			}
			else
			{
				openFunction = new CertificateApi.OpenFunction(ibp41d.b);
				releaseFunction = new CertificateApi.ReleaseFunction(ibp41d.b);
				createFunction = new CertificateApi.CreateFunction(ibp41d.b);
				closeFunction = new CertificateApi.CloseFunction(ibp41d.c);
				queryFunction = new CertificateApi.QueryFunction(ibp41d.d);
				alternateQueryFunction = new CertificateApi.AlternateQueryFunction(ibp41d.b);
				lookupFunction = new CertificateApi.LookupFunction(ibp41d.b);
				exportFunction = new CertificateApi.ExportFunction(ibp41d.b);
				importFunction = new CertificateApi.ImportFunction(ibp41d.b);
			}
		}

		public static bool CloseStore(nint store, int flags)
		{
			return ibp41d.a(store, flags);
		}
		
		public static nint CreateCertificateContext(int encoding, byte[] data, int length)
		{
			return ibp41d.a(encoding, data, length);
		}
		
		public static unsafe bool AddCertificateContextToStore(nint store, nint context, int disposition)
		{
			return ibp41d.CertAddCertificateContextToStore(store, (ibp41x*)(void*)context, disposition, null);
		}
		
		public static unsafe nint DuplicateCertificateContext(nint context)
		{
			return (nint)ibp41d.CertDuplicateCertificateContext((ibp41x*)(void*)context);
		}
		
		public static bool EnumStores(int flags, nint location, nint argument, CertificateApi.EnumCallback callback)
		{
			return ibp41d.a(flags, location, argument, callback);
		}
		
		public static unsafe nint FindCertificateInStore(nint store, int encoding, int flags, int type, nint parameter, nint previous)
		{
			return (nint)ibp41d.CertFindCertificateInStore(store, encoding, flags, type, parameter, (ibp41x*)(void*)previous);
		}
		
		public static void ReleaseHandle(nint handle)
		{
			ibp41d.a(handle);
		}
		
		public static unsafe int FreeCertificateContext(nint context)
		{
			return ibp41d.CertFreeCertificateContext((ibp41x*)(void*)context);
		}
		
		public static unsafe bool GetCertificateContextProperty(nint context, int property, nint data, ref int length)
		{
			return ibp41d.CertGetCertificateContextProperty((ibp41x*)(void*)context, property, data, ref length);
		}
		
		public static nint OpenStore(int provider, int encoding, nint cryptProvider, int flags, string parameter)
		{
			return ibp41d.a(provider, encoding, cryptProvider, flags, parameter);
		}
		
		public static bool ReadName(nint handle, uint type, uint flags, char[] buffer)
		{
			return ibp41d.a(handle, type, flags, buffer);
		}
		
		public static unsafe bool AcquireCertificatePrivateKey(nint context, int flags, ref nint provider, ref int keySpec, ref bool callerFree)
		{
			return ibp41d.CryptAcquireCertificatePrivateKey((ibp41x*)(void*)context, flags, null, ref provider, ref keySpec, ref callerFree);
		}

		public static unsafe bool ExportCertStore(nint store, ref ibp41h blob, string password, uint flags)
		{
			fixed (ibp41h* data = &blob)
			{
				return ibp41d.PFXExportCertStore(store, data, password, flags);
			}
		}
	}
}
