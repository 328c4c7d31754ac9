/*
 * Holds the last 32768 bytes of decompressed output in a ring: literals, back-references and
 * stored bytes are written at writePos, and filled counts bytes written but not yet copied out by
 * a(byte[],...), which returns them oldest first.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
internal class ibp41hc
{
    public void a(int value)
    {
        filled++;
        window[writePos++] = (byte)value;
        writePos &= WindowMask;
    }
    private void CopyWrapped(int from, int length, int distance)
    {
        for (int i = 0; i < length; i++)
        {
            window[writePos++] = window[from++];
            writePos &= WindowMask;
            from &= WindowMask;
        }
        return;
    }
    /// <summary>
    /// Copies in one block only when neither range crosses the end of the ring and they do not
    /// overlap; when length exceeds distance the copy goes byte by byte so fresh bytes repeat, e.g.
    /// distance 1 and length 5 repeat one byte five times.
    /// </summary>
    public void a(int length, int distance)
    {
        filled += length;
        int from = writePos - distance & WindowMask;
        int limit = WindowSize - length;
        int i;
        if (from <= limit && writePos < limit)
        {
            if (length <= distance)
            {
                ibp41o.a(window, from, window, writePos, length);
                writePos += length;
            }
            else
            {
                for (i = 0; i < length; i++)
                    window[writePos++] = window[from + i];
            }
        }
        else
            CopyWrapped(from, length, distance);
        return;
    }
    /// <summary>
    /// Limited by free space and by source.d(); a read that crosses the end is split in two, and
    /// the second part is read only if the first was complete.
    /// </summary>
    public int a(ibp41jf source, int length)
    {
        if (WindowSize - filled < length)
            length = WindowSize - filled;
        if (source.d() < length)
            length = source.d();
        int tail = WindowSize - writePos;
        int read;
        if (length > tail)
        {
            read = source.b(window, writePos, tail);
            if (read == tail)
                read += source.b(window, 0, length - tail);
        }
        else
            read = source.b(window, writePos, length);
        writePos = writePos + read & WindowMask;
        filled += read;
        return read;
    }
    public int b()
    {
        return WindowSize - filled;
    }
    public int a()
    {
        return filled;
    }
    public int a(byte[] buffer, int offset, int length)
    {
        // E.g. writePos 100, filled 300, length 200 gives start 0, so the 200 bytes at 32568 to
        // 32767 are copied and the newest 100 stay pending.
        int start = writePos;
        if (length > filled)
            length = filled;
        else
            start = writePos - filled + length & WindowMask;
        int copied = length;
        int wrapped = length - start;
        if (wrapped > 0)
        {
            ibp41o.a(window, WindowSize - wrapped, buffer, offset, wrapped);
            offset += wrapped;
            length = start;
        }
        ibp41o.a(window, start - length, buffer, offset, length);
        filled -= copied;
        if (filled < 0)
            throw new LibraryException(199, "window not filled");
        return copied;
    }
    private byte[] window = new byte[WindowSize];
    private int filled = 0;
    private int writePos = 0;
    public ibp41hc()
    {
    }

    private static int WindowSize = 32768;
    private static int WindowMask = WindowSize - 1;

}
}
