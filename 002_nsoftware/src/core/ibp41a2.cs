/*
 * Compresses input into dynamic-Huffman deflate blocks: c() copies input given by b(byte[],...)
 * into the window ri, finds matches through the hash heads p and chain links q, and passes
 * literals and matches to j, which writes a block to k when it fills. d() or e() asks c() to end
 * with a final block or a flush. Output is drained through d(byte[],...), which adds to the total
 * i.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
internal class ibp41a2
{
	/// <summary>
	/// Clamps level to 1..6, so level 9 acts as 6 and searches at most 1000 candidates per chain.
	/// </summary>
	public void b(int level)
	{
		if (level < 1) level = 1;
		if (level > 6) level = 6;
		this.m = chainLengths[level-1];
	}
	private int Hash(int first, int second, int third)
	{
		return (first << 6 ^ second << 3 ^ third) & 16383;
	}
	private void InsertString(int first, int second, int third, int position)
	{
		int hash = (first << 6 ^ second << 3 ^ third) & 16383;
		int previous = this.p[hash];
		this.p[hash] = (short)position;
		this.q[position] = (short)previous;
		return;
	}
	/// <summary>
	/// Rebases stored positions after the window drops by offset bytes; heads that pointed below
	/// offset now lie outside the window and are emptied.
	/// </summary>
	private void SlideHashTables(int offset)
	{
		int index = 0;
		while (index < o)
		{
			int entry = this.p[index] & 65535;
			if (entry != 65535)
				if (entry >= offset)
					this.p[index] = (short)(entry-offset);
				else
					this.p[index] = Empty;
			index++;
		}
		index = offset;
		while (index < this.rj)
		{
			int entry = this.q[index] & 65535;
			if (entry != 65535 && entry >= offset)
				this.q[index-offset] = (short)(entry-offset);
			else
				this.q[index-offset] = Empty;
			index++;
		}
		return;
	}
	private int[] chainLengths = new int[6];
	internal int m = 80;
	public ibp41a2()
	{
		this.chainLengths[0] = 6;
		this.chainLengths[1] = 20;
		this.chainLengths[2] = 45;
		this.chainLengths[3] = 80;
		this.chainLengths[4] = 200;
		this.chainLengths[5] = 1000;
		this.j = new ibp41n();
		this.k = new ibp41js();
		this.l = 0;
		this.i = 0L;
		this.ri = new byte[65535];
		this.rj = 0;
		this.rk = 0;
		this.p = new short[o];
		int index = 0;
		while (index < o)
		{
			this.p[index] = Empty;
			index++;
		}
		this.q = new short[65535];
		index = 0;
		while (index < 65535)
		{
			this.q[index] = Empty;
			index++;
		}
		this.f();
	}
	public void f()
	{
		this.l = 0;
		this.i = 0L;
		this.k.b();
		this.j.a();
		this.rj = 1;
		this.rk = 1;
		int index = 0;
		while (index < o)
		{
			this.p[index] = Empty;
			index++;
		}
		index = 0;
		while (index < 65535)
		{
			this.q[index] = Empty;
			index++;
		}
		return;
	}
	public bool c()
	{
		return this.rm == this.rn && this.k.c();
	}
	public bool g()
	{
		return this.l == 2 && this.k.c();
	}
	public bool h()
	{
		return this.l == 0 && this.k.c();
	}
	public int d(byte[] buffer, int offset, int count)
	{
		int written = this.k.a(buffer, offset, count);
		this.i += (long)written;
		return written;
	}
	/// <summary>
	/// Writes a non-final stored block of length zero: three zero bits, then LEN 0 and its
	/// complement 65535 as NLEN, the form the deflate format gives such a block.
	/// </summary>
	public int a(byte[] buffer, int offset, int count)
	{
		this.k.a(0, 3);
		this.k.d();
		this.k.a(0, 16);
		this.k.a(65535, 16);
		return this.k.a(buffer, offset, count);
	}
	private void FindLongestMatch(int hash, int offset)
	{
		// Walks from the newest candidate until a link is empty, lies more than 32768 bytes back,
		// or the budget m is spent, leaving the best length and start in r and s.
		int chainLeft = this.m;
		int candidate = this.p[hash] & 65535;
		int current = this.rj + offset;
		while (candidate != 65535 && candidate >= current - 32768 && chainLeft-- > 0)
		{
			if (this.ri[candidate + this.r] == this.ri[current + this.r])
			{
				int length = 0;
				while (length < this.n && this.ri[candidate + length] == this.ri[current + length])
					length++;
				if (length > this.r)
				{
					this.r = length;
					this.s = candidate;
					if (length == this.n)
						return;
				}
			}
			// The chain is cut here, so later searches through it also stop at this candidate.
			if (--chainLeft == 0)
			{
				this.q[candidate] = Empty;
				return;
			}
			candidate = this.q[candidate] & 65535;
		}
		return;
	}
	private bool DeflateBlock(bool partial)
	{
		bool full = false;
		// Keeps 259 bytes of lookahead so a full 258-byte match and the hash one byte ahead stay
		// inside loaded data.
		int limit = this.rk - 257 - 2;
		this.n = 258;
		while (this.rj < limit)
		{
			int hash = this.Hash((int)this.ri[this.rj], (int)this.ri[this.rj+1], (int)this.ri[this.rj + 2]);
			this.r = 0;
			if ((int)this.p[hash] != Empty)
				this.FindLongestMatch(hash, 0);
			// Lazy match: a longer match at the next byte sends this byte as a literal first; r is
			// not reset, so only a strictly longer match replaces the first one.
			if (this.r > 2)
			{
				int previousLength = this.r;
				hash = this.Hash((int)this.ri[this.rj+1], (int)this.ri[this.rj+2], (int)this.ri[this.rj + 3]);
				if ((int)this.p[hash] != Empty)
				{
					this.FindLongestMatch(hash, 1);
					if (previousLength < this.r)
					{
						this.InsertString((int)this.ri[this.rj], (int)this.ri[this.rj+1], (int)this.ri[this.rj+2], this.rj);
						full = this.j.c((int)this.ri[this.rj++] & 255);
						if (full)
							return true;
					}
				}
				this.InsertString((int)this.ri[this.rj], (int)this.ri[this.rj+1], (int)this.ri[this.rj+2], this.rj);
				full = this.j.a(this.r, this.rj-this.s);
				int end = this.rj + this.r;
				this.rj++;
				if (full)
				{
					this.rj = end;
					return true;
				}
				while (this.rj < end)
				{
					int nextHash = (this.ri[this.rj] << 6 ^ this.ri[this.rj+1] << 3 ^ this.ri[this.rj + 2]) & 16383;
					int previous = this.p[nextHash] & 65535;
					this.p[nextHash] = (short)this.rj;
					this.q[this.rj] = (short)previous;
					this.rj++;
				}
			}
			else
			{
				int literalHash = (this.ri[this.rj] << 6 ^ this.ri[this.rj+1] << 3 ^ this.ri[this.rj + 2]) & 16383;
				int previous = this.p[literalHash] & 65535;
				this.p[literalHash] = (short)this.rj;
				this.q[this.rj] = (short)previous;
				full = this.j.c((int)this.ri[this.rj++] & 255);
			}
			if (full)
				return true;
		}
		// With partial set, the held-back tail waits for more input; otherwise FlushTail encodes
		// it.
		if (partial)
			return false;
		this.FlushTail();
		return true;
	}
	private void FlushTail()
	{
		bool full = true;
		// n is capped at the bytes left, e.g. 100 when 100 remain; the last one or two bytes
		// cannot be hashed and go out as literals in the loop below.
		while (this.rj < this.rk-2)
		{
			int hash = this.Hash((int)this.ri[this.rj], (int)this.ri[this.rj+1], (int)this.ri[this.rj + 2]);
			this.r = 0;
			if ((int)this.p[hash] != Empty)
			{
				this.n = (this.rk-this.rj);
				if (this.n > 258)
					this.n = 258;
				this.FindLongestMatch(hash, 0);
			}
			this.InsertString((int)this.ri[this.rj], (int)this.ri[this.rj+1], (int)this.ri[this.rj+2], this.rj);
			if (this.r < 3)
			{
				full = this.j.c((int)this.ri[this.rj++] & 255);
				if (full)
					return;
			}
			else
			{
				full = this.j.a(this.r, this.rj-this.s);
				int end = this.rj + this.r;
				this.rj++;
				while (this.rj < end)
				{
					if (this.rj < this.rk-2)
						this.InsertString((int)this.ri[this.rj], (int)this.ri[this.rj+1], (int)this.ri[this.rj+2], this.rj);
					this.rj++;
				}
				if (full)
					return;
			}
		}

		while (this.rj < this.rk)
		{
			full = this.j.c((int)this.ri[this.rj++] & 255);
			if (full)
				return;
		}
		return;
	}
	private void FillWindow()
	{
		// Slides the window so 32768 bytes stay behind rj. E.g. rj 40000, rk 50000 and 20000 bytes
		// pending: shift is 7232, rj becomes 32768, rk 42768, and all 20000 bytes then fit.
		if (this.rk + this.rn - this.rm >= 65535)
		{
			int shift = this.rj - 32768;
			ibp41o.a(this.ri, shift, this.ri, 0, this.rk-shift);
			this.SlideHashTables(shift);
			this.rj -= shift;
			this.rk -= shift;
		}
		int amount = Math.Min(65535-this.rk, this.rn-this.rm);
		ibp41o.a(this.rl, this.rm, this.ri, this.rk, amount);
		this.rk += amount;
		this.rm += amount;
		return;
	}
	/// <summary>
	/// Drains k while k.c() is false; otherwise encodes while 257 bytes of lookahead remain,
	/// writing a non-final block each time j fills. Under a request the tail is encoded and, once
	/// rj reaches rk, the last block is written, final only when finishing, and l becomes 2 or 0.
	/// </summary>
	public int c(byte[] buffer, int offset, int count)
	{
		bool ready = this.k.c();
		if (!ready)
			return this.d(buffer, offset, count);
		if (this.rm < this.rn)
			this.FillWindow();
		if (this.rj + 257 <= this.rk)
		{
			ready = this.DeflateBlock(true);
			if (ready)
			{
				this.j.a(this.k, false);
				this.j.a();
				return this.d(buffer, offset, count);
			}
		}
		if (this.l == 1 || this.l == 3)
		{
			this.DeflateBlock(false);
			if (this.rj != this.rk)
			{
				this.j.a(this.k, false);
				this.j.a();
				return this.d(buffer, offset, count);
			}
			this.j.a(this.k, this.l == 1);
			this.j.a();
			if (this.l == 1)
				this.k.d();
			this.l = this.l == 1 ? 2 : 0;
			return this.d(buffer, offset, count);
		}
		if (this.l == 2)
			return this.d(buffer, offset, count);
		return 0;
	}
	/// <summary>
	/// Keeps a reference, not a copy: the buffer must stay unchanged until rm reaches rn.
	/// </summary>
	public void b(byte[] buffer, int offset, int count)
	{
		this.rl = buffer;
		this.rm = offset;
		this.rn = offset + count;
		return;
	}
	public void d()
	{
		this.l = 1;
		return;
	}
	public void e()
	{
		this.l = 3;
		return;
	}
	internal byte[] ri;
	internal int rj;
	internal int rk;
	internal byte[] rl;
	internal int rm;
	internal int rn;
	internal long i;
	internal ibp41n j;
	internal ibp41js k;
	/// <summary>
	/// 0 idle, 1 finish requested, 2 finished, 3 flush requested.
	/// </summary>
	internal int l;
	internal int n;
	/// <summary>
	/// Chain heads per hash and links per window position; Empty is stored as -1 and reads as 65535
	/// once masked.
	/// </summary>
	internal short[] p;
	internal short[] q;
	internal int r;
	internal int s;
	private static short Empty = -1;
	public static int o = 16384;
}
}
