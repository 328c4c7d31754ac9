using System;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace nsoftware.Sys.Internal.Private
{
#pragma warning disable CS1591

	[StructLayout(LayoutKind.Sequential, Size = 512)]
	internal unsafe struct NativeEntry
	{
		public char* Name;
		public char* Value;
		public uint Flags;
		public uint Kind;
		public uint Length;
		public void* Context;
		public uint Index;
	}

	internal unsafe struct IndexedBlob
	{
		public uint Index;
		public Public.DataBlob Data;
	}

	internal unsafe struct NativeKeyParams
	{
		public int Origin;
		public Public.NativeOption* Option;
		public Public.NativeObjectId ObjectId;
		public IntPtr Handle;
		public Public.DataBlob* Input;
		public Public.DataBlob* Output;
		public char* Label;
	}

#pragma warning restore CS1591
} // nsoftware.Sys.Internal.Private
