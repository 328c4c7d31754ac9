using System;

namespace nsoftware.core
{
/// <summary>
/// Bit reader over the compressed input of the inflater: bits are taken
/// least significant first. The input given to SetInput is appended to what
/// is still unread, so a caller may hand over data in pieces of any size.
/// </summary>
internal class ibp41jf
{
    private byte[] window = new byte[0];
    private int windowStart = 0;
    private int windowEnd = 0;
    private uint buffer = 0;
    private int bitsInBuffer = 0;

    public void SetInput(byte[] data, int offset, int count)
    {
        int left = windowEnd - windowStart;
        byte[] joined = new byte[left + count];
        Array.Copy(window, windowStart, joined, 0, left);
        Array.Copy(data, offset, joined, left, count);
        window = joined;
        windowStart = 0;
        windowEnd = joined.Length;
    }

    // The next count bits (count at most 16) without taking them, or -1 when
    // the input does not hold that many.
    public int PeekBits(int count)
    {
        while (bitsInBuffer < count)
        {
            if (windowStart == windowEnd)
            {
                return -1;
            }
            buffer |= (uint)(window[windowStart++] & 0xff) << bitsInBuffer;
            bitsInBuffer += 8;
        }
        return (int)(buffer & ((1u << count) - 1));
    }

    public void DropBits(int count)
    {
        buffer >>= count;
        bitsInBuffer -= count;
    }

    public int AvailableBits
    {
        get { return bitsInBuffer + 8 * (windowEnd - windowStart); }
    }

    public void SkipToByteBoundary()
    {
        buffer >>= bitsInBuffer & 7;
        bitsInBuffer &= ~7;
    }

    // Whole bytes not yet taken (those already in the bit buffer included).
    public int d()
    {
        return windowEnd - windowStart + (bitsInBuffer >> 3);
    }

    // Copies whole bytes at a byte boundary; returns how many were copied.
    public int b(byte[] output, int offset, int length)
    {
        int copied = 0;
        while (bitsInBuffer > 0 && length > 0)
        {
            output[offset++] = (byte)buffer;
            buffer >>= 8;
            bitsInBuffer -= 8;
            length--;
            copied++;
        }
        int count = Math.Min(length, windowEnd - windowStart);
        Array.Copy(window, windowStart, output, offset, count);
        windowStart += count;
        return copied + count;
    }

    // Keeps the position of the reader, so that a piece that could not be read whole can be read again.
    public void Mark()
    {
        markStart = windowStart;
        markBuffer = buffer;
        markBits = bitsInBuffer;
    }

    public void Reset()
    {
        windowStart = markStart;
        buffer = markBuffer;
        bitsInBuffer = markBits;
    }

    private int markStart = 0;
    private uint markBuffer = 0;
    private int markBits = 0;
}
}
