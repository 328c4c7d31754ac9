/*
 * Collects up to 16384 literals and matches for one block while counting symbol frequencies, then
 * a(writer, last) builds the literal/length, distance and code-length trees and writes a
 * dynamic-Huffman deflate block; a() must clear it before the next block.
 */
namespace nsoftware.core
{
internal class ibp41n
{
	public ibp41n()
	{
		// Order in which deflate stores the code-length code lengths in the block header.
		this.ru[0] = 16;
		this.ru[1] = 17;
		this.ru[2] = 18;
		this.ru[3] = 0;
		this.ru[4] = 8;
		this.ru[5] = 7;
		this.ru[6] = 9;
		this.ru[7] = 6;
		this.ru[8] = 10;
		this.ru[9] = 5;
		this.ru[10] = 11;
		this.ru[11] = 4;
		this.ru[12] = 12;
		this.ru[13] = 3;
		this.ru[14] = 13;
		this.ru[15] = 2;
		this.ru[16] = 14;
		this.ru[17] = 1;
		this.ru[18] = 15;
		this.rv = new ibp41ld(286, 15);
		this.rw = new ibp41ld(30, 15);
		this.d = new ibp41lr(19, 7);
		this.e = new byte[16384];
		this.f = new short[16384];
		this.g = 0;
		return;
	}
	public void a()
	{
		this.rv = new ibp41ld(286, 15);
		this.rw = new ibp41ld(30, 15);
		this.d = new ibp41lr(19, 7);
		for (int index = 0; index < 16384; index++)
		{
			this.e[index] = 0;
			this.f[index] = 0;
		}
		this.g = 0;
		return;
	}
	/// <summary>
	/// Takes length minus 3; e.g. length 20 gives 17, two halvings give code 269, and the low 2
	/// bits of 17, value 1, are later written as its extra bits.
	/// </summary>
	private int LengthCode(int length)
	{
		if (length == 255)
			return 285;
		int code = 257;
		while (length >= 8)
		{
			code += 4;
			length >>= 1;
		}
		return code + length;
	}
	private int DistanceCode(int distance)
	{
		// Finds the top bits of distance minus 1; e.g. distance 100 gives 99, then code 13 with 5
		// extra bits holding 3.
		distance--;
		int code= 0;
		if (distance > 511)
		{
			code += 16;
			distance >>= 8;
		}
		if (distance > 31)
		{
			code += 8;
			distance >>= 4;
		}
		if (distance > 7)
		{
			code += 4;
			distance >>= 2;
		}
		if (distance > 3)
		{
			code += 2;
			distance >>= 1;
		}
		return code + distance;
	}
	public bool c(int literal)
	{
		this.e[this.g] = (byte)literal;
		// Distance 0 marks a literal.
		this.f[this.g] = 0;
		this.g++;
		this.rv.rr[literal]++;
		return this.g == 16384;
	}
	public bool a(int length, int distance)
	{
		this.e[this.g] = (byte)(length-3);
		this.f[this.g] = (short)distance;
		this.g++;
		this.rv.rr[this.LengthCode(length-3)]++;
		this.rw.rr[this.DistanceCode(distance)]++;
		return this.g == 16384;
	}
	public void a(ibp41js output, bool last)
	{
		this.rv.rr[256]++;
		this.rv.c();
		this.rw.c();
		this.rv.a();
		this.rw.a();
		this.rv.a(this.d);
		this.rw.a(this.d);
		this.d.c();
		int codeCount = 4;
		// Trims trailing unused entries in that order but keeps at least 4.
		for (int index = 18; index > codeCount; index--)
		{
			if (this.d.d[(int)this.ru[index]] != 0)
				codeCount = index+1;
		}
		// Header: final flag, block type 2 for dynamic codes, then HLIT, HDIST and HCLEN as counts
		// minus 257, 1 and 4.
		output.a(last ? 1 : 0, 1);
		output.a(2, 2);
		output.a(this.rv.b()-257, 5);
		output.a(this.rw.b()-1, 5);
		output.a(codeCount-4, 4);
		for (int index = 0; index < codeCount; index++)
			output.a((int)this.d.d[(int)this.ru[index]], 3);
		this.rv.a(output, this.d);
		this.rw.a(output, this.d);
		this.rv.a(output);
		this.rw.a(output);
		for (int index = 0; index < this.g; index++)
		{
			if (this.f[index] == 0)
			{
				this.rv.b(this.e[index] & 255);
				continue;
			}
			int lengthValue = this.e[index] & 255;
			int distanceValue = this.f[index] & 65535;
			int lengthCode = this.LengthCode(lengthValue);
			int distanceCode = this.DistanceCode(distanceValue);
			this.rv.b(lengthCode);
			if (lengthCode >= 261 && lengthCode <= 284)
			{
				int extraBits = (lengthCode-261)/4;
				output.a(lengthValue & (1 << extraBits)-1, extraBits);
			}
			this.rw.b(distanceCode);
			if (distanceCode >= 4)
			{
				int extraBits = (distanceCode-2)/2;
				output.a(distanceValue-1&(1 << extraBits)-1, extraBits);
			}
		}
		this.rv.b(256);
		return;
	}
	internal byte[] ru = new byte[19];
	internal ibp41ld rv;
	internal ibp41ld rw;
	internal ibp41lr d;
	internal byte[] e;
	internal short[] f;
	internal int g;
}
}
