using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using nsoftware.Sys.Internal.Private;

namespace nsoftware.Sys.Internal.Public
{
#pragma warning disable CS1591

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct ByteDataBlob {
		public unsafe byte* Bytes;
		public Public.DataBlob Data;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeRecordHeader {
		public uint First;
		public ushort FirstFlags;
		public uint Second;
		public ushort SecondFlags;
		public uint Third;
		public ushort ThirdFlags;
		public uint Fourth;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeStringList {
		public uint Count;
		public uint Flags;
		public unsafe Public.NativeStringEntry* Entries;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeBufferInfo {
		public int Status;
		public uint Size;
		public uint Capacity;
		public uint Flags;
		public unsafe void* Buffer;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct DataBlob {
		public int Length;
		public IntPtr Pointer;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeProperty {
		public unsafe byte* Name;
		public bool IsSet;
		public Public.DataBlob Value;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeTimestamp {
		public uint LowPart;
		public uint HighPart;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeBstr {
		public int Length;
		public unsafe byte* Text;
		public int Capacity;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeStringEntry {
		public int Length;
		public uint Flags;
		public unsafe byte* Text;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeIntFields {
		public int Field1;
		public int Field2;
		public int Field3;
		public int Field4;
		public int Field5;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativePropertySet {
		public uint Version;
		public Public.DataBlob Id;
		public Public.ByteDataBlob Content;
		public Public.DataBlob Extra;
		public Public.NativeTimestamp ValidFrom;
		public Public.NativeTimestamp ValidTo;
		public Public.DataBlob Signature;
		public Public.NativeBase Base;
		public Public.NativeBstr Name;
		public Public.NativeBstr Description;
		public uint PropertyCount;
		public unsafe Public.NativeProperty* Properties;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeBase {
		public Public.ByteDataBlob Data;
		public Public.NativeBstr Name;
	}

	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal unsafe struct NativeOption {
		public int Origin;
		public unsafe byte* Name;
		public uint PropertySetCount;
		public unsafe Public.NativePropertySet* PropertySets;
		public unsafe void* Context;
	}

	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeObjectId {
		public int High;
		public int Low;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	internal struct NativeSystemTime {
		public short Year;
		public short Month;
		public short DayOfWeek;
		public short Day;
		public short Hour;
		public short Minute;
		public short Second;
		public short Milliseconds;
	}

#pragma warning restore CS1591
} // nsoftware.Sys.Internal.Public
