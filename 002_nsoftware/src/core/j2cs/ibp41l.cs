using System;
using System.IO;

namespace nsoftware.core.j2cs
{
	/// <summary>
	/// Output stream collecting what is written in a byte array.
	/// </summary>
	internal class ibp41l : StreamConnection
	{
		internal ibp41l() : base(new MemoryStream()) { }

		// What was written so far.
		internal byte[] a() { return ((MemoryStream)stream).ToArray(); }

		// Number of bytes written.
		internal int c() { return (int)stream.Length; }

		// Drops what was written.
		internal void d() {
			stream.SetLength(0);
			stream.Position = 0;
		}
	}
}
