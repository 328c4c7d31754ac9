/*
 * Huffman tree node: a leaf holds a symbol and its weight, an inner node the summed weight of its
 * two children and symbol -1.
 */
namespace nsoftware.core
{
internal class ibp41kk
{
	public ibp41kk(int weight, int symbol)
	{
     	ro = weight;
		b = symbol;
		c = null;
		d = null;
	}

	public ibp41kk(ibp41kk left, ibp41kk right)
	{
		c = left;
		d = right;
		ro = left.ro + right.ro;
		b = -1;
	}

	public void a(byte[] lengths, int depth)
	{
		if (c == null)
			lengths[b] = (byte)depth;
		else
		{
			c.a(lengths, depth + 1);
			d.a(lengths, depth + 1);
		}
		return;
	}
	public int ro;
	public int b;
	public ibp41kk c;
	public ibp41kk d;

}
}
