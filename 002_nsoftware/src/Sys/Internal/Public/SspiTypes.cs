using System;
using System.Runtime.InteropServices;

namespace nsoftware.Sys.Internal.Public
{
	// SSPI credential or context handle (CredHandle / CtxtHandle); passed by reference to the security DLLs.
	[StructLayout(LayoutKind.Sequential)]
	internal class ibp41a
	{
		public IntPtr a; // dwLower
		public IntPtr b; // dwUpper
	}

	// SecBuffer
	[StructLayout(LayoutKind.Sequential)]
	internal unsafe struct ibp41r
	{
		public int a;   // cbBuffer
		public int b;   // BufferType
		public byte* c; // pvBuffer
	}

	// SecBufferDesc
	[StructLayout(LayoutKind.Sequential)]
	internal unsafe struct ibp41c
	{
		public int a;     // ulVersion
		public int b;     // cBuffers
		public ibp41r* c; // pBuffers
	}

	// SecPkgContext_StreamSizes (SECPKG_ATTR_STREAM_SIZES)
	[StructLayout(LayoutKind.Sequential)]
	internal struct ibp41s
	{
		public int a; // cbHeader
		public int b; // cbTrailer
		public int c; // cbMaximumMessage
		public int d; // cBuffers
		public int e; // cbBlockSize
	}

	// SecPkgContext_ConnectionInfo (SECPKG_ATTR_CONNECTION_INFO)
	[StructLayout(LayoutKind.Sequential)]
	internal struct ibp41b
	{
		public uint a; // dwProtocol
		public uint b; // aiCipher
		public uint c; // dwCipherStrength
		public uint d; // aiHash
		public uint e; // dwHashStrength
		public uint f; // aiExch
		public uint g; // dwExchStrength
	}

	// CERT_CHAIN_POLICY_STATUS
	[StructLayout(LayoutKind.Sequential)]
	internal unsafe struct ibp41d
	{
		public int a;   // cbSize
		public uint b;  // dwError
		public int c;   // lChainIndex
		public int d;   // lElementIndex
		public void* e; // pvExtraPolicyStatus
	}
}
