/*
 * Keeps three 32-bit keys: a(byte) mixes one byte into all of them, and a() derives a byte from
 * key2 alone.
 */
namespace nsoftware.core
{
internal class ibp41gi
{
	private uint key0;
	private uint key1;
	private uint key2;
	public byte a()
	{
		uint temp = this.key2 & 65535 | 2;
		return (byte)((temp * (temp ^ 1)) >> 8);
	}
	public void a(byte value)
	{
		this.key0 = ibp41d6.a(this.key0, value);
		this.key1 += this.key0 & 255;
		this.key1 = this.key1 * 134775813+1;
		this.key2 = ibp41d6.a(this.key2, (byte)(this.key1 >> 24));
	}
}
}
