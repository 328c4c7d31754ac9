using System;
using System.IO;

namespace nsoftware.core.j2cs
{
	/// <summary>
	/// Input stream reading a byte array.
	/// </summary>
	internal class ibp41g : StreamConnection
	{
		internal ibp41g(byte[] data) : base(new MemoryStream(data, false)) { }
	}
}
