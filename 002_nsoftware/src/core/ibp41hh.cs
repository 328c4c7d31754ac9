/*
 * Min-heap of ibp41kk nodes ordered by weight ro, used to pair the two lightest nodes when
 * building a Huffman tree.
 */
namespace nsoftware.core
{
internal class ibp41hh
{
	public ibp41hh(short[] weights, int capacity)
	{
		this.b = new ibp41kk[capacity];
		this.c = 0;
		for (int index = 0; index < weights.Length; index++)
		{
			if (weights[index] != 0)
				this.b[this.c++] = new ibp41kk((int)weights[index], index);
		}
		// Fewer than two used symbols give no tree; code 132 lets the caller handle that case.
		if (this.c < 2)
			throw new LibraryException(132, "Trivial heap exception.");
		for (int index = this.c/2-1; index >= 0; index--)
			this.SiftDown(index);
		return;
	}
	public ibp41kk a()
	{
		if (this.c < 1)
			throw new LibraryException(199, "extract attempted of empty heap");
		ibp41kk top = this.b[0];
		this.b[0] = this.b[this.c-1];
		this.c --;
		this.SiftDown(0);
		return top;
	}
	public void a(ibp41kk node)
	{
		if (this.c == this.b.Length)
			throw new LibraryException(199, "heap too large");
		this.c++;
		int position = this.c-1;
		while (position > 0 && this.b[((position-1)/2)].ro > node.ro)
		{
			this.b[position] = this.b[(position-1)/2];
			position = (position-1)/2;
		}
		this.b[position] = node;
		return;
	}
	private void SiftDown(int index)
	{
		// A missing child counts as weight rp, 50000000, above any sum of up to 286 short weights
		// (at most about 9.4 million), so it is never chosen.
		int leftWeight = 2*index+1 < this.c ? this.b[(2*index)+1].ro : rp;
		int rightWeight = 2*index+2 < this.c ? this.b[(2*index)+2].ro : rp;
		int smallest=index;
		if (leftWeight < this.b[index].ro)
			smallest = 2*index+1;
		if (rightWeight < this.b[smallest].ro)
			smallest = 2*index+2;
		if (smallest != index)
		{
			ibp41kk swap = this.b[index];
			this.b[index] = this.b[smallest];
			this.b[smallest] = swap;
			this.SiftDown(smallest);
		}
		return;
	}
	internal ibp41kk[] b;
	public int c = 0;
	public static int rp = 50000000;
}
}
