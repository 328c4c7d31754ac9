namespace nsoftware.core.j2cs
{
/// <summary>
/// A file opened for writing at any position ("w" or "rw" mode) or for
/// reading ("r"), with the Java-style names the protocol client uses.
/// </summary>
internal class RandomAccessFile
{
	private System.IO.FileStream file;

	internal RandomAccessFile(string path, string mode)
	{
		bool write = mode.IndexOf('w') >= 0;
		file = new System.IO.FileStream(path,
			write ? System.IO.FileMode.OpenOrCreate : System.IO.FileMode.Open,
			write ? System.IO.FileAccess.ReadWrite : System.IO.FileAccess.Read);
	}

	public void seek(long position)
	{
		file.Seek(position, System.IO.SeekOrigin.Begin);
	}

	public void setLength(long length)
	{
		file.SetLength(length);
	}

	public void write(byte[] data, int offset, int count)
	{
		file.Write(data, offset, count);
	}

	public void write(byte[] data)
	{
		file.Write(data, 0, data.Length);
	}

	public void close()
	{
		file.Close();
	}
}
}
