/*
 * Writes bytes to an output connection and an optional mirror writer together, collecting single
 * bytes from ds in a 1000-byte buffer and sending that buffer before any block write, flush or
 * close so byte order is kept.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
internal class ibp41lp : IStreamControl
{
	public void dq(bool value)
	{
		this.forwardClose = value;
		return;
	}
	internal ibp41d a = new ibp41d();
	internal ibp41d b = new ibp41d();
	internal long c = 0L;
	internal byte[] f = new byte[1000];
	internal int g = 0;
	private StreamConnection target;
	private IByteWriter mirror;
	private bool forwardClose = false;
	public ibp41lp(StreamConnection output, IByteWriter copy)
	{
		this.target = output;
		this.mirror = copy;
		return;
	}
	public void dr(byte[] buffer, int offset, int count)
	{
		if (this.g != 0)
		{
			if (this.target != null) this.target.cj(this.f, 0, this.g);
			if (this.mirror != null) this.mirror.a(this.f, 0, this.g);
			this.g = 0;
		}
		if (count != 0)
		{
			if (this.target != null) this.target.cj(buffer, offset, count);
			if (this.mirror != null) this.mirror.a(buffer, offset, count);
		}
		return;
	}
	public void ds(int value)
	{
		// The buffer is emptied only when already full, so the 1000th single byte stays pending
		// until the next call.
		if (this.g == this.f.Length)
		{
			if (this.target != null) this.target.cj(this.f, 0, this.f.Length);
			if (this.mirror != null) this.mirror.a(this.f, 0, this.f.Length);
			this.g = 0;
		}
		this.f[this.g++] = (byte)value;
		return;
	}
	public void dt()
	{
		this.dr(null, 0, 0);
		if (this.target != null) this.target.ck();
		return;
	}
	public void du()
	{
		this.dr(null, 0, 0);
		if (this.target != null)
		{
			// Closing the target happens only after dq(true); otherwise only pending bytes are
			// pushed.
			if (this.forwardClose) this.target.cl();
		}
		return;
	}
}
}
