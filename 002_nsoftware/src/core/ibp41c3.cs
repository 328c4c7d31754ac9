using System.IO;

namespace nsoftware.core
{
/// <summary>
/// Input stream that inflates raw deflate data read from another stream (j).
/// Subclasses read their own header from j and check their trailer in w(),
/// which runs once the compressed data has ended; a(int) reads trailer bytes.
/// </summary>
internal class ibp41c3 : nsoftware.core.j2cs.StreamConnection
{
	protected internal nsoftware.core.j2cs.StreamConnection j;
	protected internal ibp41f9 inflater;
	// Number of bytes read from j so far.
	protected internal long qk = 0L;
	private byte[] inputBuffer;
	private bool ended = false;
	private bool closeSource = true;
	private bool closed = false;

	public ibp41c3(nsoftware.core.j2cs.StreamConnection input) : this(input, new ibp41f9(), 4096)
	{
	}

	public ibp41c3(nsoftware.core.j2cs.StreamConnection input, ibp41f9 inflater, int bufferSize)
	{
		this.j = input;
		this.inflater = inflater;
		this.inputBuffer = new byte[bufferSize];
	}

	// Whether closing this stream closes j too.
	internal void a(bool value)
	{
		closeSource = value;
	}

	public override int ca()
	{
		byte[] one = new byte[1];
		int read;
		while ((read = cb(one, 0, 1)) == 0)
		{
		}
		return read < 0 ? -1 : (one[0] & 0xff);
	}

	public override int cb(byte[] buffer, int offset, int count)
	{
		if (closed)
		{
			throw new IOException("Stream closed.");
		}
		if (ended)
		{
			return -1;
		}
		if (count == 0)
		{
			return 0;
		}
		int read;
		while ((read = inflater.b(buffer, offset, count)) == 0)
		{
			if (inflater.IsFinished())
			{
				ended = true;
				w();
				return -1;
			}
			if (!inflater.IsNeedingInput())
			{
				throw new IOException("The compressed data is invalid.");
			}
			int length = j.cb(inputBuffer, 0, inputBuffer.Length);
			if (length <= 0)
			{
				throw new IOException("Unexpected end of compressed data.");
			}
			qk += length;
			inflater.a(inputBuffer, 0, length);
		}
		return read;
	}

	// Called once when the compressed data has ended.
	protected internal virtual void w()
	{
	}

	// Reads the count bytes that follow the compressed data.
	protected internal byte[] a(int count)
	{
		byte[] result = new byte[count];
		int done = inflater.CopyRemainingInput(result, 0, count);
		while (done < count)
		{
			int read = j.cb(result, done, count - done);
			if (read <= 0)
			{
				throw new IOException("Unexpected end of compressed data.");
			}
			qk += read;
			done += read;
		}
		return result;
	}

	public override void cl()
	{
		if (closed)
		{
			return;
		}
		closed = true;
		if (closeSource)
		{
			j.cl();
		}
	}
}
}
