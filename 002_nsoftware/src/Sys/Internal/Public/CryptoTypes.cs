using System;
using System.Runtime.InteropServices;
using nsoftware.Sys.Internal.Signatures;

namespace nsoftware.Sys.Internal.Public
{
	// CERT_CONTEXT
	[StructLayout(LayoutKind.Sequential)]
	internal unsafe struct ibp41x
	{
		public int EncodingType;      // dwCertEncodingType
		public byte* Encoded;         // pbCertEncoded
		public int EncodedLength;     // cbCertEncoded
		public CertInfo* Info;        // pCertInfo
		public IntPtr Store;          // hCertStore
	}

	// DATA_BLOB (CRYPT_DATA_BLOB, CERT_NAME_BLOB, CRYPT_INTEGER_BLOB)
	[StructLayout(LayoutKind.Sequential)]
	internal struct ibp41h
	{
		public int a;    // cbData
		public IntPtr b; // pbData
	}

	// FILETIME
	[StructLayout(LayoutKind.Sequential)]
	internal struct ibp41n
	{
		public uint a; // dwLowDateTime
		public uint b; // dwHighDateTime
	}

	// SYSTEMTIME
	[StructLayout(LayoutKind.Sequential)]
	internal struct ibp41z
	{
		public ushort a; // wYear
		public ushort b; // wMonth
		public ushort c; // wDayOfWeek
		public ushort d; // wDay
		public ushort e; // wHour
		public ushort f; // wMinute
		public ushort g; // wSecond
		public ushort h; // wMilliseconds
	}

	// CERT_PUBLIC_KEY_INFO
	[StructLayout(LayoutKind.Sequential)]
	internal struct ibp41w
	{
		public CryptAlgorithm Algorithm;
		public BitBlob PublicKey;
	}

	// CERT_TRUST_STATUS
	[StructLayout(LayoutKind.Sequential)]
	internal struct ibp41y
	{
		public int a; // dwErrorStatus
		public int b; // dwInfoStatus
	}
}
