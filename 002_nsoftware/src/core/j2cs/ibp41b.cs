namespace nsoftware.core.j2cs
{
/// <summary>
/// Read-only System.IO.Stream over an inflating input stream (ibp41c3).
/// </summary>
internal class ibp41b : System.IO.Stream
{
	private nsoftware.core.ibp41c3 source;
	private long position = 0;

	internal ibp41b(nsoftware.core.ibp41c3 source)
	{
		this.source = source;
	}

	public override bool CanRead { get { return true; } }
	public override bool CanSeek { get { return false; } }
	public override bool CanWrite { get { return false; } }
	public override long Length { get { throw new System.NotSupportedException(); } }
	public override long Position
	{
		get { return position; }
		set { throw new System.NotSupportedException(); }
	}

	public override int Read(byte[] buffer, int offset, int count)
	{
		int read = source.cb(buffer, offset, count);
		if (read < 0)
		{
			return 0;
		}
		position += read;
		return read;
	}

	public override void Write(byte[] buffer, int offset, int count)
	{
		throw new System.NotSupportedException();
	}

	public override long Seek(long offset, System.IO.SeekOrigin origin)
	{
		throw new System.NotSupportedException();
	}

	public override void SetLength(long value)
	{
		throw new System.NotSupportedException();
	}

	public override void Flush()
	{
	}

	public override void Close()
	{
		source.cl();
		base.Close();
	}
}
}
