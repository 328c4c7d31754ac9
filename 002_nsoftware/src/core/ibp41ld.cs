/*
 * Run-length encodes the code lengths in base.d into deflate code-length symbols, kept in rt with
 * extra-bit values in b and their bit counts in c; the int d hides the inherited array d and
 * counts the symbols.
 */
namespace nsoftware.core
{
internal class ibp41ld : ibp41lr
{
	public ibp41ld(int size, int maxBits) : base(size, maxBits)
	{
		this.d = 0;
	}
	private int CountRun(int value, int start, int max)
	{
		int count = 0;
		while (start < base.d.Length && count < max && base.d[start++] == value)
			count++;
		return count;
	}
	public void a()
	{
		int index = 0;
		this.rt = new byte[base.d.Length];
		this.b = new int[base.d.Length];
		this.c = new int[base.d.Length];
		while (index < base.d.Length)
		{
			if (base.d[index] == 0)
			{
				int run = 1 + this.CountRun(0, index+1, 137);
				// A zero run reaching the end is dropped, since the header stops at the last used
				// length; if every length is zero, one 0 is kept.
				if (index + run == base.d.Length)
				{
					if (this.d == 0)
						this.rt[this.d++] = 0;
					return;
				}
				if (run >= 11)
				{
					this.c[this.d] = 7;
					this.b[this.d] = run-11;
					this.rt[this.d++] = 18;
					index += run;
				}
				else if (run >= 3)
				{
					this.c[this.d] = 3;
					this.b[this.d] = run-3;
					this.rt[this.d++] = 17;
					index += run;
				}
				else
				{
					this.rt[this.d++] = 0;
					index++;
				}
			}
			else
			{
				int run = 1 + this.CountRun((int)base.d[index], index+1, 6);
				this.rt[this.d++] = base.d[index];
				index++;
				// Repeats after the first copy use symbol 16; e.g. five 5s give 5, then 16 with
				// extra value 1 for four repeats.
				if (run >= 4)
				{
					this.b[this.d] = (byte)(run-4);
					this.c[this.d] = 2;
					this.rt[this.d++] = 16;
					index += run - 1;
				}
			}
		}
		return;
	}
	public void a(ibp41js output, ibp41lr codeLengthTree)
	{
		codeLengthTree.a(output);
		for (int index = 0; index < this.d; index++)
		{
			codeLengthTree.b((int)this.rt[index]);
			if (this.rt[index] > 15)
				output.a((int)this.b[index], (int)this.c[index]);
		}
		return;
	}
	public void a(ibp41lr codeLengthTree)
	{
		for (int index = 0; index < this.d; index++)
			codeLengthTree.rr[(int)this.rt[index]]++;
		return;
	}
	internal byte[] rt;
	internal int[] b;
	internal int[] c;
	internal int d = 0;
}
}
