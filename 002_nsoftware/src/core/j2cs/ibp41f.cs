/*
 * Wraps a file path and answers existence, size and name queries from the file system on each
 * call, and creates new empty files with random names.
 */
using System;
using System.IO;

namespace nsoftware.core.j2cs
{
	/// <summary>
	/// A path in the file system (file).
	/// </summary>
	internal class ibp41f
	{
		private string path;

		internal ibp41f(string path) { this.path = path; }

		internal string GetPath() { return path; }

		// Path of the file.
		internal string d() { return path; }

		// Whether the file exists.
		internal bool b() { return File.Exists(path); }

		// Length of the file in bytes (0 when it does not exist).
		internal long c() { return b() ? new FileInfo(path).Length : 0; }

		// Name of the file, without its folder.
		internal string f() { return Path.GetFileName(path); }

		internal bool exists() { return b(); }

		internal long length() { return c(); }

		// Creates an empty file with a new name in a folder (the temporary
		// folder when none is given).
		internal static ibp41f a(string folder) {
			string name = Path.Combine(folder == null || folder.Length == 0 ? Path.GetTempPath() : folder, Path.GetRandomFileName());
			// CreateNew fails if the name already exists, and the using block closes the stream at
			// once, leaving a zero-length file.
			using (new FileStream(name, FileMode.CreateNew, FileAccess.Write)) { }
			return new ibp41f(name);
		}
	}
}
