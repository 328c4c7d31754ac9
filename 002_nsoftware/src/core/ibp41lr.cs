/*
 * Builds a length-limited Huffman code from the counts in rr: c() grows a tree from a heap of
 * weights, stores each leaf depth in d, pulls depths above rq back to rq, then assigns canonical
 * codes to rs, bit-reversed for output. a(writer) must be called before b(symbol) writes a code.
 */
namespace nsoftware.core
{
internal class ibp41lr
{
	public ibp41lr(int size, int maxBits)
	{
		this.rq = (byte)maxBits;
		this.rr = new short[size];
		this.rs = new short[size];
		this.d = new byte[size];
		for (int index = 0; index < size; index++)
		{
			this.rr[index] = 0;
			this.rs[index] = 0;
			this.d[index] = 0;
		}
		return;
	}
	public void c()
	{
		try
		{
			ibp41kk root = this.BuildTree(this.rr);
			root.a(this.d, 0);
			short[] counts = this.CountLengths(this.d);
			this.AssignCodes(this.d, counts);
			return;
		}
		catch (LibraryException ex)
		{
			if (ex.b() != 132)
				throw ex;
			// With fewer than two used symbols, the only used symbol, if any, gets length 1.
			this.SetSingleCode();
		}
		return;
	}
	public void a(ibp41js output)
	{
		this.writer = output;
		return;
	}
	public void b(int symbol)
	{
		this.writer.a((int)this.rs[symbol], (int)this.d[symbol]);
		return;
	}
	/// <summary>
	/// Number of symbols up to the last nonzero length, never less than 1.
	/// </summary>
	public int b()
	{
		int last = this.d.Length-1;
		while (this.d[last] == 0 && last > 0)
			last--;
		return last + 1;
	}
	private ibp41kk BuildTree(short[] weights)
	{
		ibp41hh heap = new ibp41hh(weights, weights.Length);
		while (heap.c > 1)
		{
			ibp41kk first = heap.a();
			ibp41kk second = heap.a();
			heap.a(new ibp41kk(first, second));
		}
		return heap.a();
	}
	/// <summary>
	/// Each move of a code from length bits to bits+1 takes 1 &lt;&lt; (rq - bits) off the
	/// overflow; afterwards symbols are drawn from a new heap lightest first and given the longest
	/// lengths, so rarer symbols get longer codes.
	/// </summary>
	private void RebalanceLengths(byte[] lengths, short[] counts, int overflow)
	{
		int bits = this.rq;
		do
		{
			while (counts[--bits] == 0)
			{}
			do
			{
				counts[bits]--;
				counts[bits+1]++;
				overflow -= 1 << this.rq-bits;
				bits++;
			}
			while (overflow > 0 && bits < (int)this.rq);
		}
		while (overflow > 0);
		if (overflow < 0)
		{
			counts[(int)this.rq] += (short)(overflow/2);
			counts[this.rq-1] -= (short)(overflow/2);
		}
		try
		{
			ibp41hh heap = new ibp41hh(this.rr, this.rr.Length);
			int length = (int)this.rq;
			while (length >= 1)
			{
				for (int index = 0; index < (int)counts[length]; index++)
					lengths[heap.a().b] = (byte)length;
				length--;
			}
		}
		catch (LibraryException ex)
		{
			if (ex.b() == 132)
				throw new LibraryException(199, "Unexpected trivial heap.");
			throw ex;
		}
		return;
	}
	private int CountOverflow(byte[] overflowCounts)
	{
		int total = 0;
		int carry = 0;
		// Walks up from the deepest level; nodes at one level pair into half as many parents
		// above, so an odd carry means the counts cannot come from a binary tree.
		for (int index = (int)this.rq+100-1; index >= (int)this.rq + 1; index--)
		{
			if (carry % 2 != 0)
				throw new LibraryException(199, "Uneven overflow.");
			carry /= 2;
			total += (int)overflowCounts[index] + carry;
			carry += (int)overflowCounts[index];
		}
		return total;
	}
	private short[] CountLengths(byte[] lengths)
	{
		byte[] overflowCounts = new byte[(int)this.rq + 100];
		for (int index = 0; index < (int)this.rq + 100; index++)
			overflowCounts[index] = 0;
		bool overflowed = false;
		short[] counts = new short[(int)this.rq + 1];
		for (int index = 0; index <= (int)this.rq; index++)
			counts[index] = 0;
		for (int index = 0; index < lengths.Length; index++)
		{
			if (lengths[index] > this.rq)
			{
				overflowCounts[(int)lengths[index]]++;
				lengths[index] = this.rq;
				overflowed = true;
			}
			counts[(int)lengths[index]]++;
		}
		if (overflowed)
			this.RebalanceLengths(lengths, counts, this.CountOverflow(overflowCounts));
		return counts;
	}
	/// <summary>
	/// Codes are built left-justified in 16 bits: a code of length L takes 1 &lt;&lt; (16 - L) of
	/// the range, and a complete code fills exactly 65536.
	/// </summary>
	private void AssignCodes(byte[] lengths, short[] counts)
	{
		int code = 0;
		counts[0] = 0;
		int[] nextCode = new int[(int)this.rq + 1];
		for (int bits = 1; bits <= (int)this.rq; bits++)
		{
			nextCode[bits] = code;
			code += counts[bits] << 16 - bits;
		}
		if (code != 65536)
			throw new LibraryException(199, "Codes do not add up");
		for (int symbol = 0; symbol < lengths.Length; symbol++)
		{
			if (lengths[symbol] != 0)
			{
				this.rs[symbol] = a(nextCode[(int)lengths[symbol]]);
				nextCode[(int)lengths[symbol]] += 1 << 16 - (int)lengths[symbol];
			}
		}
		return;
	}
	private void SetSingleCode()
	{
		int index = 0;
		while (index < this.rr.Length && this.rr[index] == 0)
			index++;
		if (index != this.rr.Length)
			this.d[index] = 1;
		return;
	}
	public short[] rr;
	public short[] rs;
	public byte[] d;
	public byte rq = 15;
	private ibp41js writer = null;
	private static byte[] reversedNibbles;
	/// <summary>
	/// reversedNibbles[x] is x with its four bits reversed, e.g. 1 (0001) becomes 8 (1000).
	/// </summary>
	static ibp41lr()    {
		reversedNibbles = new byte[16];
        reversedNibbles[0] = 0;
	    reversedNibbles[1] = 8;
	    reversedNibbles[2] = 4;
       	reversedNibbles[3] = 12;
		for (int index = 0; index < 4; index++)
		{
	      	reversedNibbles[4+index] = (byte)(reversedNibbles[index] + 2 & 15);
     		reversedNibbles[8+index] = (byte)(reversedNibbles[index] + 1 & 15);
	    	reversedNibbles[12+index] = (byte)(reversedNibbles[index] + 3 & 15);
		}
	}
	/// <summary>
	/// Reverses all 16 bits through the nibble table so a left-justified code ends up in the low
	/// bits, first bit lowest; e.g. the 3-bit code 101 is 0xA000 and comes out as 5.
	/// </summary>
	public static short a(int code)
	{
		return (short)(reversedNibbles[code & 15] << 12 | reversedNibbles[code>>4 & 15] << 8 | reversedNibbles[code>>8 & 15] << 4 | reversedNibbles[code>>12] & 15);
	}

}
}
