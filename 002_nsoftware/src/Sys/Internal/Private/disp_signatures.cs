using System;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace nsoftware.Sys.Internal.Private
{
#pragma warning disable CS1591

	[StructLayout(LayoutKind.Sequential, Size = 512)]
	internal unsafe struct ibp41n // CRYPT_KEY_PROV_INFO
	{
		public char* a; // pwszContainerName
		public char* b; // pwszProvName
		public uint c; // dwProvType
		public uint d; // dwFlags
		public uint e; // cProvParam
		public void* f; // rgProvParam
		public uint g; // dwKeySpec
	}

	internal unsafe struct IndexedBlob
	{
		public uint Index;
		public Public.ibp41h Data;
	}

	// CERT_CHAIN_ELEMENT
	internal unsafe struct NativeKeyParams
	{
		public int Origin;
		public Public.ibp41x* Option;
		public Public.ibp41y ObjectId;
		public IntPtr Handle;
		public Public.ibp41h* Input;
		public Public.ibp41h* Output;
		public char* Label;
	}

#pragma warning restore CS1591
} // nsoftware.Sys.Internal.Private
