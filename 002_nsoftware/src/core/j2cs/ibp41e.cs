using System;
using System.IO;

namespace nsoftware.core.j2cs
{
	/// <summary>
	/// Input stream reading a file.
	/// </summary>
	internal class ibp41e : StreamConnection
	{
		internal ibp41e(string path) : base(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)) { }

		internal ibp41e(ibp41f file) : this(file.GetPath()) { }
	}
}
