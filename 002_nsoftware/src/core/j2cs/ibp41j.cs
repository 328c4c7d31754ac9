using System;
using System.IO;

namespace nsoftware.core.j2cs
{
	/// <summary>
	/// Output stream writing a file, from its start or at its end.
	/// </summary>
	internal class ibp41j : StreamConnection
	{
		internal ibp41j(string path) : this(path, false) { }

		internal ibp41j(string path, bool append) : base(new FileStream(path, append ? FileMode.Append : FileMode.Create, FileAccess.Write, FileShare.Read)) { }

		internal ibp41j(ibp41f file) : this(file.GetPath(), false) { }
	}
}
