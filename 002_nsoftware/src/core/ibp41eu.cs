/*
 * Reads a zlib-wrapped stream: it checks the two-byte header, lets the base reader decompress the
 * body, feeds each decompressed chunk into a running Adler-32 checksum, and when the base calls
 * w() compares that checksum with the four-byte trailer.
 */
using System.IO;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
internal class ibp41eu : ibp41c3
{
	private ibp41en checksum;
	private static int TrailerLength = 4;
	public ibp41eu(nsoftware.core.j2cs.StreamConnection input) : this(input, true)
	{
		return;
	}
	private bool headerRead = false;
	/// <summary>
	/// With readHeader false, the header is instead parsed on the first cb call.
	/// </summary>
	public ibp41eu(nsoftware.core.j2cs.StreamConnection input, bool readHeader) : base(input, new ibp41f9(), 4096)
	{
		this.checksum = new ibp41en();
		if (readHeader)
			this.ReadHeader();
		return;
	}
	private void ReadHeader()
	{
		int cmf = this.j.ca();
		if (cmf == -1)
			throw new System.IO.IOException("The ZLIB header is invalid.");
		int flags = this.j.ca();
		if (flags == -1)
			throw new System.IO.IOException("The ZLIB header is invalid.");
		if ((cmf & 15) != 8)
			throw new System.IO.IOException("Unsupported compression algorithm, or stream is not in zlib format.");
		if (cmf > 127)
			throw new System.IO.IOException("Unsupported LZ77 window size.");
		if ((flags & 32) == 32)
			throw new System.IO.IOException("Dictionaries are not supported.");
		// The two header bytes read big-endian must be a multiple of 31; for example 0x78 0x9C
		// gives 30876 = 31 × 996.
		if (((cmf << 8) + flags) % 31 != 0)
			throw new System.IO.IOException("FCHECK value is incorrect.");
		this.qk += 2L;
		this.headerRead = true;
		return;
	}
	public override int cb(byte[] buffer, int offset, int count)
	{
		if (!this.headerRead)
			this.ReadHeader();
		int read = base.cb(buffer, offset, count);
		// Only the bytes actually produced are hashed, so the checksum covers exactly the returned
		// output.
		this.checksum.t(buffer, offset, read);
		return read;
	}
	protected internal override void w()
	{
		byte[] trailer = base.a(ibp41eu.TrailerLength);
		byte[] expected = trailer;
		byte[] actual = this.checksum.v();
		for (int index = 0; index < expected.Length; index++)
		{
			if (expected[index] != actual[index])
				throw new LibraryException(127, "The Adler-32 checksum is incorrect.");
		}
		return;
	}
}
}
