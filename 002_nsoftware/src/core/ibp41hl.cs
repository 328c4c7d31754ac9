namespace nsoftware.core {
	/// <summary>
	/// Output stream that writes GZIP data (RFC 1952): header, deflated data,
	/// then the CRC-32 and the size of the data.
	/// </summary>
	internal class ibp41hl : ibp41h0 {
	    public ibp41hl(nsoftware.core.j2cs.StreamConnection stream) : base(stream) {
	    }

	    private static byte[] gzipHeader = new byte[]{31, 139, 8, 0, 0, 0, 0, 0, 0, 255};
	    private uint crc = 0xFFFFFFFFu;
	    private uint size = 0;

	    public override void cj(byte[] data, int start, int count)
	    {
	        base.cj(data, start, count);
	        for (int i = start; i < start + count; i++) {
	            crc = ibp41d6.a(crc, data[i]);
	        }
	        size += (uint) count;
	    }

	    protected internal override void bx()
	    {
	        qg.dr(gzipHeader, 0, gzipHeader.Length);
	    }

	    protected internal override void by()
	    {
	        uint value = ~crc;
	        byte[] trailer = new byte[]{
	            (byte) value, (byte) (value >> 8), (byte) (value >> 16), (byte) (value >> 24),
	            (byte) size, (byte) (size >> 8), (byte) (size >> 16), (byte) (size >> 24)};
	        qg.dr(trailer, 0, trailer.Length);
	    }
	}
}
