using System.IO;

namespace nsoftware.core
{
/// <summary>
/// Input stream of GZIP data (RFC 1952): c() reads the header, the trailer
/// (CRC-32 and size of the data) is checked at the end.
/// </summary>
internal class ibp41ad : ibp41c3
{
	private uint crc = 0xFFFFFFFFu;
	private uint size = 0;

	public ibp41ad(nsoftware.core.j2cs.StreamConnection input) : base(input)
	{
	}

	private int ReadHeaderByte()
	{
		int value = j.ca();
		if (value == -1)
		{
			throw new IOException("The GZIP header is invalid.");
		}
		qk++;
		return value;
	}

	// Reads the GZIP header.
	internal void c()
	{
		if (ReadHeaderByte() != 31 || ReadHeaderByte() != 139)
		{
			throw new IOException("The GZIP header is invalid.");
		}
		if (ReadHeaderByte() != 8)
		{
			throw new IOException("Unsupported compression algorithm, or stream is not in GZIP format.");
		}
		int flags = ReadHeaderByte();
		for (int i = 0; i < 6; i++)
		{
			ReadHeaderByte();
		}
		if ((flags & 4) != 0)
		{
			int extraLength = ReadHeaderByte();
			extraLength |= ReadHeaderByte() << 8;
			for (int i = 0; i < extraLength; i++)
			{
				ReadHeaderByte();
			}
		}
		if ((flags & 8) != 0)
		{
			while (ReadHeaderByte() != 0)
			{
			}
		}
		if ((flags & 16) != 0)
		{
			while (ReadHeaderByte() != 0)
			{
			}
		}
		if ((flags & 2) != 0)
		{
			ReadHeaderByte();
			ReadHeaderByte();
		}
	}

	public override int cb(byte[] buffer, int offset, int count)
	{
		int read = base.cb(buffer, offset, count);
		for (int i = 0; i < read; i++)
		{
			crc = ibp41d6.a(crc, buffer[offset + i]);
		}
		if (read > 0)
		{
			size += (uint)read;
		}
		return read;
	}

	protected internal override void w()
	{
		byte[] trailer = base.a(8);
		uint expectedCrc = (uint)(trailer[0] | trailer[1] << 8 | trailer[2] << 16 | trailer[3] << 24);
		uint expectedSize = (uint)(trailer[4] | trailer[5] << 8 | trailer[6] << 16 | trailer[7] << 24);
		if (expectedCrc != ~crc)
		{
			throw new LibraryException(127, "The GZIP CRC-32 checksum is incorrect.");
		}
		if (expectedSize != size)
		{
			throw new LibraryException(127, "The GZIP data size is incorrect.");
		}
	}
}
}
