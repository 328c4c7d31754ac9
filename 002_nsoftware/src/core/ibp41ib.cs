using nsoftware.core.j2cs;

namespace nsoftware.core {
	internal class ibp41ib : ibp41h0 {
	    public ibp41ib(StreamConnection stream) : base(stream) {
	    }
	    
	    private static byte[] zlibHeader = new byte[]{120, 156};
	    private ibp41en checksum = new ibp41en();
	    
	    /// <summary> Adds a sub-range of bytes from the given byte array to data that will be compressed.
	    /// </summary>
	    public override void  cj(byte[] data, int start, int count)
	    {
	        base.cj(data, start, count);
	        checksum.t(data, start, count);
	    }
	    
	    protected internal override void  bx()
	    {
	        qg.dr(zlibHeader, 0, 2);
	    }
	    
	    protected internal override void  by()
	    {
	        byte[] value = checksum.v();
	        qg.dr(value, 0, value.Length);
	    }
	}
}
