using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using nsoftware.Sys.Internal.Private;

namespace nsoftware.Sys.Internal.Public
{
#pragma warning disable CS1591

	// CRYPT_ALGORITHM_IDENTIFIER
	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ByteDataBlob {
		public unsafe byte* Bytes;
		public Public.ibp41h Data;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ibp41b { // SecPkgContext_ConnectionInfo
		public uint a; // dwProtocol
		public ushort b; // aiCipher
		public uint c; // dwCipherStrength
		public ushort d; // aiHash
		public uint e; // dwHashStrength
		public ushort f; // aiExch
		public uint g; // dwExchStrength
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ibp41c { // SecBufferDesc
		public uint a; // ulVersion
		public uint b; // cBuffers
		public unsafe Public.ibp41r* c; // pBuffers
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ibp41d { // CERT_CHAIN_POLICY_STATUS
		public int a; // cbSize
		public uint b; // dwError
		public uint c; // lChainIndex
		public uint d; // lElementIndex
		public unsafe void* e; // pvExtraPolicyStatus
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ibp41h { // DATA_BLOB
		public int a; // cbData
		public IntPtr b; // pbData
	}

	// CERT_EXTENSION
	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeProperty {
		public unsafe byte* Name;
		public bool IsSet;
		public Public.ibp41h Value;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ibp41n { // FILETIME
		public uint LowPart;
		public uint HighPart;
	}

	// CRYPT_BIT_BLOB
	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeBstr {
		public int Length;
		public unsafe byte* Text;
		public int Capacity;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ibp41r { // SecBuffer
		public int a; // cbBuffer
		public uint b; // BufferType
		public unsafe byte* c; // pvBuffer
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ibp41s { // SecPkgContext_StreamSizes
		public int a; // cbHeader
		public int b; // cbTrailer
		public int c; // cbMaximumMessage
		public int d; // cBuffers
		public int e; // cbBlockSize
	}

	// CERT_INFO
	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativePropertySet {
		public uint Version;
		public Public.ibp41h Id;
		public Public.ByteDataBlob Content;
		public Public.ibp41h Extra;
		public Public.ibp41n ValidFrom;
		public Public.ibp41n ValidTo;
		public Public.ibp41h Signature;
		public Public.ibp41w Base;
		public Public.NativeBstr Name;
		public Public.NativeBstr Description;
		public uint PropertyCount;
		public unsafe Public.NativeProperty* Properties;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ibp41w { // CERT_PUBLIC_KEY_INFO
		public Public.ByteDataBlob Data;
		public Public.NativeBstr Name;
	}

	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal unsafe struct ibp41x { // CERT_CONTEXT
		public int Origin;
		public unsafe byte* Name;
		public uint PropertySetCount;
		public unsafe Public.NativePropertySet* PropertySets;
		public unsafe void* Context;
	}

	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ibp41y { // CERT_TRUST_STATUS
		public int a; // dwErrorStatus
		public int b; // dwInfoStatus
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ibp41z { // SYSTEMTIME
		public short a; // wYear
		public short b; // wMonth
		public short c; // wDayOfWeek
		public short d; // wDay
		public short e; // wHour
		public short f; // wMinute
		public short g; // wSecond
		public short h; // wMilliseconds
	}

#pragma warning restore CS1591
} // nsoftware.Sys.Internal.Public
